Imports RnD.Model

Namespace API.Procedures
  ''' <summary>
  ''' Worksheet Procedures
  ''' </summary>
  ''' <remarks></remarks>
  Public Interface IWorksheetProcedures

    ''' <summary>
    ''' Gets a Workshet By Id.
    ''' </summary>
    ''' <param name="aWorksheetId">The worksheet id.</param>
    ''' <returns>The worksheet if found, otherwise nothing.</returns>
    Function GetWorksheet(ByVal aWorksheetId As Nullable(Of Decimal)) As IWorksheet

    ''' <summary>
    ''' Gets a Workshet By ShortDescription
    ''' </summary>
    ''' <param name="aWorksheetShortDescription">The worksheet to fetch.</param>
    ''' <returns>The Worksheet object when found, otherwise nothing.</returns>
    Function GetWorksheet(ByVal aWorksheetShortDescription As String) As IWorksheet

    ''' <summary>
    ''' Creates a new worksheet by its shortdescription
    ''' NOTE: Though this Resturns a worksheet it is not yet persited, use GetWorksheet to abtain access to the persited worksheet.
    ''' </summary>
    ''' <param name="aShortDescription">The ShortDescription</param>
    ''' <param name="aCreationType">Specify if as from this level creation must be done in depth. NOTE: this is only supported for sampletypes at this moment,
    ''' other types will be created without depth creation.</param>
    ''' <returns>The created worksheet</returns>
    Function CreateWorkSheet(ByVal aShortDescription As String,
                             Optional aCreationType As Common.Enums.WsCreateSc = Common.Enums.WsCreateSc.NormalCreation) As IWorksheet


    ''' <summary>
    ''' Creates a new worksheet by providing the id of the worksheettype the worksheet will be based on
    ''' </summary>
    ''' <param name="aWorksheetTypeId">The ID of the worksheet type</param>
    ''' <param name="aWorksheetTypeVersion">The version of the worksheet type</param>
    ''' <param name="aCreationType">Let's you dictate if you want to trigger depth creation when True is passed,
    ''' please note that depth creation will only work in case WorkflowCenterMode is used (else the worksheet must be completed manually).</param>
    ''' <returns>The newly created worksheet</returns>
    ''' <remarks></remarks>
    Function CreateWorkSheet(ByVal aWorksheetTypeId As Nullable(Of Decimal),
                             ByVal aWorksheetTypeVersion As Nullable(Of Decimal),
                             Optional aCreationType As Common.Enums.WsCreateSc = Common.Enums.WsCreateSc.NormalCreation) As IWorksheet


    ''' <summary>
    ''' Changes the status of a worksheet to the provided statusid
    ''' </summary>
    ''' <param name="aWorksheet">The worksheet for which the status is to be changed</param>
    ''' <param name="aStatusId">The id of the new status for the worksheet</param>
    ''' <remarks></remarks>
    Sub ChangeStatus(ByVal aWorksheet As Model.IWorksheet, ByVal aStatusId As Decimal)
    ''' <summary>
    ''' Complete the worksheet status by worksheet id
    ''' </summary>
    ''' <param name="aId">The id of the worksheet for which the status is to be changed</param>
    ''' <remarks></remarks>
    Sub CompleteWorksheet(ByVal aId As Decimal)
    ''' <summary>
    ''' Complete the worksheet status by worksheet short description
    ''' </summary>
    ''' <param name="aWorksheetShortDescription">The short description of the worksheet for which the status is to be changed</param>
    ''' <remarks></remarks>
    Sub CompleteWorksheet(ByVal aWorksheetShortDescription As String)

    ''' <summary>
    ''' Gets and returns the free and un-used rows of a worksheet 
    ''' </summary>
    ''' <param name="aWorksheetID"></param>
    ''' <returns>The free and un-used rows numbers</returns>
    ''' <remarks></remarks>
    Function GetNumberOfFreeRows(ByVal aWorksheetID As Decimal) As Decimal

    ''' <summary>
    ''' Gets and returns a list of worksheets with active life cycle 
    ''' </summary>
    ''' <returns>A list of worksheets where status life cycle phase is set to active </returns>
    ''' <remarks></remarks>
    Function GetActiveWorksheets() As List(Of IWorksheet)

    ''' <summary>
    ''' Gets and returns a list of worksheet types
    ''' </summary>
    ''' <returns>Returns the worksheet types</returns>
    ''' <remarks></remarks>
    Function GetWorksheetTypes() As List(Of IWorksheetType)

    ''' <summary>
    ''' Gets and returns a list of active worksheet types
    ''' </summary>
    ''' <returns>A list of active worksheet types</returns>
    ''' <remarks></remarks>
    Function GetActiveWorksheetTypes() As List(Of IWorksheetType)

    ''' <summary>
    ''' Assigns the methods to the parent worksheet and checks the worksheet details rows and worksheet plates cells in case they are empty  
    ''' </summary>
    ''' <param name="aWorksheetId">The id of the parent worksheet</param>
    ''' <param name="aMethods">A list of methods which have be assigned </param>
    ''' <remarks></remarks>
    Sub AssignMethods(ByVal aWorksheetId As Decimal,
                      ByVal aMethods As List(Of IMethod))

    ''' <summary>
    ''' Assigns a method and its fixed position to the passed worksheet object or updates the position of the existing method to the desired row number
    ''' </summary>
    ''' <param name="aWorksheetId">The id of the parent worksheet object</param>
    ''' <param name="aRowNr">The desired row number</param>
    ''' <param name="aMethod">The method to assign</param>
    ''' <param name="aFixedPosition">The position of the method represented by a nullable boolean value. The default value of this parameter is set to True</param>
    Sub AssignMethod(ByVal aWorksheetId As Decimal, ByVal aRowNr As Decimal, ByVal aMethod As IMethod,
                     Optional aFixedPosition As Common.Enums.NullableBool = Common.Enums.NullableBool.True)

    ''' <summary>
    ''' Filters and Gets the rows by the passed fixed position value. In case the passed fixed position value is true, the method will get the rows which their fixed position values are true. In case the passed fixed position value is not true, the method will get the rows which their fixed position do not equal to true
    ''' </summary>
    ''' <param name="aWorksheetId">The id of the parent worksheet object in which the methods are assigned</param>
    ''' <param name="aMethod">The method object which is assigned to the parent worksheet</param>
    ''' <param name="aFixedPosition">The position of the method represented by a nullable boolean value. </param>
    Sub SetFixedPosition(ByVal aWorksheetId As Decimal, ByVal aFixedPosition As Common.Enums.NullableBool, Optional aMethod As IMethod = Nothing)


    ''' <summary>
    ''' Gets and returns a list of un-used rows of a worksheet  
    ''' </summary>
    ''' <param name="aWorksheetId">The id of current worksheet</param>
    ''' <returns>The free and un-used rows numbers</returns>
    ''' <remarks></remarks>
    Function GetWorksheetFreeRows(ByVal aWorksheetId As Decimal) As List(Of Decimal)

    ''' <summary>
    ''' Search and returns the details rows which contains passed sample attributes  
    ''' </summary>
    ''' <param name="aWorksheetId">The id of the parent worksheet in which searching occurs</param>
    ''' <param name="aSampleId">The id of the sample which is searched</param>
    ''' <returns>The list of rows containing the search sample</returns>
    ''' <remarks></remarks>
    Function FindSample(ByVal aWorksheetId As Decimal, ByVal aSampleId As Decimal) As IWorksheetDetailsRow

    ''' <summary>
    ''' Assigns a sample id to a method row number in case the row number does not contain any sample.
    ''' The function stops executing in case the row number includes any assigned samples.
    ''' </summary>
    ''' <param name="aWorksheet">The worksheet object which contains the assigned methods</param>
    ''' <param name="aRowNr">The id of the row in which the sample is going to be assigned</param>
    ''' <param name="aSampleId">The id of the sample object which is going to be assigned to the row</param>
    ''' <remarks></remarks>
    Sub AssignSample(ByVal aWorksheet As IWorksheet, ByVal aRowNr As Decimal, aSampleId As Decimal)

    ''' <summary>
    ''' Assigns an attribute to a worksheet object 
    ''' </summary>
    ''' <param name="aWorksheet">The specified worksheet object in which attribute is going to be assigned</param>
    ''' <param name="aAttribute">The specified attribute which is going to be assigned to the worksheet</param>
    ''' <remarks></remarks>
    Sub AssignAttribute(aWorksheet As IWorksheet, aAttribute As IAttribute)

    ''' <summary>
    ''' Remove an attribute from a worksheet object 
    ''' </summary>
    ''' <param name="aWorksheet">The specified worksheet object in which attribute is going to be removed from </param>
    ''' <param name="aAttribute">The specified attribute which is going to be removed</param>
    ''' <remarks></remarks>
    Sub RemoveAttribute(aWorksheet As IWorksheet, aAttribute As IAttribute)

  End Interface
End Namespace
