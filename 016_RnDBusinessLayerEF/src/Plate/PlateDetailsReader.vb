' Builds the grid model for a plate details view: one row per plate row, with one named cell per
' column, and each cell a well carrying its sample, method cells, layout field values and style.
' GetPlateWellLayoutDefinition is meant to run first. GetPlateDetailsData reads the column
' definitions and the two layout preferences it returns. It throws when the full-well-position
' preference is absent, and for any assigned well when the current-analysis preference is absent.
' Data flows from the plate's well and method-cell rows through per-well field filling, then a
' plate-header custom function for row headers, then a style custom function picked by the
' visualization preference, and finally the per-well style JSON stored in the database. The plate,
' unit handler and layout helper are created lazily and reused for the reader's lifetime.
Imports System.Data.Entity
Imports PostSharp.Patterns.Diagnostics
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.Common
Imports RnD.Common.Exceptions
Imports RnD.Common.Extensions.VB
Imports RnD.CustomFunctionTypes
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Serialization
Imports RnD.Model
Imports RnD.Model.EF

Namespace Plate
    ''' <summary>
    ''' All work goes through the session given to the constructor. Its context, custom function
    ''' resolver and user culture are read when needed, so one reader is bound to one session.
    ''' </summary>
    Friend Class PlateDetailsReader
        Inherits SessionObject

#Region "Constances"

        ''' <summary>
        ''' The custom functions that style the wells in each visualization mode, named after the
        ''' custom function type each implements.
        ''' </summary>
        Private Const AssignmentVisualizationCustomFunction As String = "PlateAssignmentStyle.vb"
        Private Const ValidationVisualizationCustomFunction As String = "PlateValidationStyle.vb"
        Private Const DataEntryVisualizationCustomFunction As String = "PlateDataEntryStyle.vb"

        ''' <summary>
        ''' Shared by all instances. It records custom function failures before they are rethrown or
        ''' swallowed.
        ''' </summary>
        Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(Plate))

#End Region

#Region "Properties"

        ''' <summary>
        ''' Created from the session on first use and reused after that, so every plate lookup in
        ''' this reader goes through one Plate object.
        ''' </summary>
        Private mPlate As Plate
        Private ReadOnly Property Plate() As Plate
            Get
                If mPlate Is Nothing Then
                    mPlate = New Plate(Session)
                End If
                Return mPlate
            End Get
        End Property

        ''' <summary>
        ''' Uses the same lazy pattern as the plate. Only GetProp uses it, to translate values of a
        ''' property named UNIT.
        ''' </summary>
        Private _mUnitPropertyHandler As Unit.UnitPropertyHandler = Nothing
        Private ReadOnly Property UnitPropertyHandler As Unit.UnitPropertyHandler
            Get
                If _mUnitPropertyHandler Is Nothing Then
                    _mUnitPropertyHandler = New Unit.UnitPropertyHandler(Session)
                End If
                Return _mUnitPropertyHandler
            End Get
        End Property

        ''' <summary>
        ''' Read from the session on every access rather than cached in a field.
        ''' </summary>
        Friend ReadOnly Property CustomFunctionResolver As ICustomFunctionResolver
            Get
                Return Session.CustomFunctionResolver
            End Get
        End Property

        ''' <summary>
        ''' Built lazily and without the session. It is used only to turn layout details into column
        ''' definitions.
        ''' </summary>
        Private mLayoutHelper As Layout.LayoutHelpers
        Private ReadOnly Property LayoutHelper As Layout.LayoutHelpers
            Get
                If mLayoutHelper Is Nothing Then
                    mLayoutHelper = New Layout.LayoutHelpers()
                End If
                Return mLayoutHelper
            End Get
        End Property

#End Region

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Get the plate and its wells, layout and cell information according to a given layout
        ''' </summary>
        ''' <param name="aPlateId">Id of the plate that is viewed</param>
        ''' <param name="aWellLayoutDefinition">The layout according to which the plate will be presented</param>
        Friend Function GetPlateDetailsData(ByVal aPlateId As Decimal, ByVal aWellLayoutDefinition As PlateWellLayoutDefinition) As PlateDetailsDataDTO

            Dim lRndvPl As RndvPl = Plate.GetPlate(aPlateId)
            ' Total is the plate's capacity, not the count of assigned wells. A plate with ROW_MAX
            ' 8 and COL_MAX 12 gives 96 even when only three wells hold samples.
            Dim lPlateDetailsDataDto = New PlateDetailsDataDTO() With {.Total = CType(lRndvPl.COL_MAX, Integer) * CType(lRndvPl.ROW_MAX, Integer)}


            'get the assigned samples
            Dim lRndvPlScList As List(Of RndvPlSc) = (From plsc In Session.Context.RndvPlSc Where plsc.PL = aPlateId Select plsc).Include(Function(lPlSc) lPlSc.RndvSc).Include(Function(lPl) lPl.RndvPl).ToList()

            'get the assigned method cells
            Dim lRndvPlScMeCellList As List(Of RndvPlScMeCell) = (From plscmecell In Session.Context.RndvPlScMeCell Where plscmecell.PL = aPlateId Select plscmecell).Include(Function(lPlScMeCell) lPlScMeCell.RndvScMeCell).Include(Function(lPlScMeCell) lPlScMeCell.RndvScMeCell.RndvRScMeCell).Include(Function(lPlScMe) lPlScMe.RndvScMeCell.RndvScMe).ToList()

            ' These preferences come from GetPlateWellLayoutDefinition. The full-well-position
            ' value picks the visualization mode for both the style custom function and the stored
            ' style column.
            Dim lPrefLayoutList = aWellLayoutDefinition.LayoutPreferences
            Dim lPrefLayout = lPrefLayoutList.Find(Function(c) c.PreferenceName = Preferences.ShowFullWellPosition.ToString)

            ' Raised when the layout definition carries no preference of that name, which happens
            ' when the preference lookup in GetPlateWellLayoutDefinition found no row.
            If lPrefLayout Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("PreferenceLayoutTypeNotFound"), LayoutType.PlateWell, Preferences.ShowFullWellPosition.ToString()))

            'Process Wells
            Dim lPlateWellDTOList = (From plsc In lRndvPlScList
                                     Select New PlateWellDto() With {.ColumnNo = plsc.COLNR, .RowNo = plsc.ROWNR, .WellType = plsc.WELL_TP, .FixedPosition = plsc.FIXED_POSITION,
                                     .AssignedObjects = New List(Of PlateAssignedObject) From
                                            {New PlateAssignedObject() With {.ObjectType = ObjectType.Sample, .Ids = New DataReader.Data.SampleKeys() With {.SampleId = plsc.SC}}}}).ToList

            'The get presented in a dictionary with the row as key, the dictionary will have as key the cell column name and as value the DTO. In this way the lookup performance will be better

            Dim lWellsDictionary As New Dictionary(Of Decimal, Dictionary(Of String, PlateWellDto))
            ' Each PlateWellDto starts with exactly one assigned object, the sample of its
            ' RndvPlSc row. This loop then adds method cells, layout fields and method cell values
            ' to it.
            For Each lNewWellInfo In lPlateWellDTOList

                Dim lWellRowNo As Decimal = lNewWellInfo.RowNo
                Dim lWellColumnNo As Decimal = lNewWellInfo.ColumnNo

                'Method cells and method assigned to the well
                If lRndvPlScMeCellList.Count > 0 Then
                    ' Matching is by row and column number only, so every method cell at the
                    ' well's position is attached, whichever sample it belongs to.
                    Dim lAssignedMethodCells As List(Of PlateAssignedObject) = lRndvPlScMeCellList.Where(Function(y) y.ROWNR = lWellRowNo AndAlso y.COLNR = lWellColumnNo).Select(Function(x) New PlateAssignedObject() With {.ObjectType = ObjectType.MethodCell, .Ids = New DataReader.Data.MethodCellKeys() With {.CellId = x.CELL, .MethodNode = x.MENODE, .MethodId = x.ME, .ParameterId = x.PA, .ParameterNode = x.PANODE, .ParameterGroupId = x.PG, .ParameterGroupNode = x.PGNODE, .SampleId = x.SC}}).ToList()
                    lNewWellInfo.AssignedObjects.AddRange(lAssignedMethodCells)

                    ' Only the first matching method cell supplies the method keys, so a well gets
                    ' at most one Method entry however many cells it has.
                    Dim lAssignedMethod As PlateAssignedObject = lRndvPlScMeCellList.Where(Function(y) y.ROWNR = lWellRowNo AndAlso y.COLNR = lWellColumnNo).Select(Function(x) New PlateAssignedObject() With {.ObjectType = ObjectType.Method, .Ids = New DataReader.Data.MethodKeys() With {.MethodNode = x.MENODE, .MethodId = x.ME, .ParameterId = x.PA, .ParameterNode = x.PANODE, .ParameterGroupId = x.PG, .ParameterGroupNode = x.PGNODE, .SampleId = x.SC}}).FirstOrDefault()
                    lNewWellInfo.AssignedObjects.Add(lAssignedMethod)
                End If

                ' One WellLayoutField is appended per column definition even when the well has no
                ' matching sample or method cell. Each well's field list therefore begins with as
                ' many entries as the layout has columns, in layout order.
                For Each lPlateWellColumnDefinition In aWellLayoutDefinition.PlateWellColumnDefinitions
                    'Well layous informations have been assigned in the wells List, no separate entities available
                    'last assigned sample is displayed
                    FillInWellLayoutInformation(lNewWellInfo, lPlateWellColumnDefinition, lRndvPlScList, lRndvPlScMeCellList)
                Next

                'Method cells
                FillInWellMethodCellInformation(lNewWellInfo, lRndvPlScMeCellList, lPrefLayoutList)

                ' Cell names are zero-based while column numbers start at 1, so column 1 becomes
                ' "Cell0" and column 12 becomes "Cell11". The row loop below builds the same
                ' names, which lets assigned wells and default wells share one dictionary.
                Dim lCellName = "Cell" & (lNewWellInfo.ColumnNo - 1).ToString()

                ' Two RndvPlSc rows at the same row and column would make Dictionary.Add throw
                ' ArgumentException, so the query above must yield one row per position.
                If lWellsDictionary.ContainsKey(lWellRowNo) Then
                    lWellsDictionary(lWellRowNo).Add(lCellName, lNewWellInfo)
                Else
                    Dim lColumnWellDictionary As New Dictionary(Of String, PlateWellDto)
                    lColumnWellDictionary.Add(lCellName, lNewWellInfo)
                    lWellsDictionary.Add(lWellRowNo, lColumnWellDictionary)
                End If
            Next

            Dim lPlateHeader As IPlateHeader

            'Get the header according to the language
            lPlateHeader = GetPlateDetailsHeader(aPlateId)

            Dim lPlateDetailsRow As List(Of PlateDetailsRowDTO) = New List(Of PlateDetailsRowDTO)

            ' Rows run from 1 to ROW_MAX. A well whose row number lies outside that range stays in
            ' the dictionary but never appears in the result.
            For lRowNumber As Decimal = 1 To lRndvPl.ROW_MAX

                Dim lPlateDetailsRowDTO As PlateDetailsRowDTO = New PlateDetailsRowDTO()

                'if row is defined in the model populate the cells
                If lWellsDictionary.ContainsKey(lRowNumber) Then
                    ' The row's own dictionary becomes its Cells, so the default wells added next
                    ' go into the same instance that holds the assigned ones.
                    Dim lCellWellDictionary = lWellsDictionary(lRowNumber)
                    lPlateDetailsRowDTO.Cells = lCellWellDictionary
                    For lColumnNumber As Decimal = 1 To lRndvPl.COL_MAX
                        Dim lCellName = "Cell" & (lColumnNumber - 1).ToString()
                        'if cell is defined in the model don't create default wells
                        If Not lPlateDetailsRowDTO.Cells.ContainsKey(lCellName) Then
                            ' Placeholder wells carry only their position: no assigned objects,
                            ' layout fields or style. RezolveWellsStyleFromDB leaves them alone
                            ' because no RndvPlSc row matches them.
                            Dim lPlateWellDto As New PlateWellDto() With {.ColumnNo = lColumnNumber, .RowNo = lRowNumber}
                            lPlateDetailsRowDTO.Cells.Add(lCellName, lPlateWellDto)
                        End If
                    Next
                Else
                    'define default cells if all cells of the row are not defined
                    lPlateDetailsRowDTO.Cells = New Dictionary(Of String, PlateWellDto)
                    For lColumnNumber As Decimal = 1 To lRndvPl.COL_MAX
                        Dim lCellName = "Cell" & (lColumnNumber - 1).ToString()
                        Dim lPlateWellDto As New PlateWellDto() With {.ColumnNo = lColumnNumber, .RowNo = lRowNumber}
                        lPlateDetailsRowDTO.Cells.Add(lCellName, lPlateWellDto)
                    Next
                End If

                'take plate column header from the plateheader object based on rownumber - 1
                Dim lRowIndex As Integer = CType(lRowNumber - 1, Integer)
                ' The header's Rows are indexed from zero, so row 1 takes Rows(0). The header
                ' custom function must supply at least ROW_MAX entries.
                lPlateDetailsRowDTO.RowHeaderPlate = lPlateHeader.Rows(lRowIndex)
                lPlateDetailsRowDTO.RowSeqNumber = lRowIndex + 1

                lPlateDetailsRow.Add(lPlateDetailsRowDTO)
            Next

            lPlateDetailsDataDto.Rows = lPlateDetailsRow

            ' TryCast gives Nothing when the factory's object does not implement
            ' IPlateDetailsData, and that Nothing is what the style custom function then receives.
            Dim lCustomLayerData = TryCast(Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lPlateDetailsDataDto), IPlateDetailsData)

            ' The stored-style pass runs after this call. For any well with a stored style in the
            ' chosen mode, the Style and Icon on the returned DTO therefore come from the
            ' database.
            TryExecutePlateStyleCustomFunction(lCustomLayerData, lPrefLayout.PreferenceValue, aPlateId)
            'Assign the wells style
            Return RezolveWellsStyleFromDB(lPrefLayout.PreferenceValue, lPlateDetailsDataDto, lRndvPlScList)
        End Function

        ''' <summary>
        ''' Changes the DTO in place and also returns it. Wells with no RndvPlSc row, and wells
        ''' whose style column for the chosen mode is null, keep whatever Style and Icon they
        ''' already had.
        ''' </summary>
        Private Function RezolveWellsStyleFromDB(aWellVisualizationPrefvalue As String, aPlateDetailsDataDto As PlateDetailsDataDTO, aWells As List(Of RndvPlSc)) As PlateDetailsDataDTO

            For Each plateRow In aPlateDetailsDataDto.Rows
                For Each dbcell In plateRow.Cells

                    'Find the corresponding well object
                    Dim rndvPlSc As RndvPlSc = aWells.Where(Function(dbwell) dbwell.COLNR = dbcell.Value.ColumnNo AndAlso dbwell.ROWNR = dbcell.Value.RowNo).FirstOrDefault()
                    'Replace well style
                    If rndvPlSc IsNot Nothing Then
                        ' Each cell searches the whole well list. A 96-well plate with 96 assigned
                        ' rows does up to 9216 position comparisons here.
                        Dim plateWellStyle = GetWellStyleObject(aWellVisualizationPrefvalue, rndvPlSc)
                        If plateWellStyle IsNot Nothing Then
                            dbcell.Value.Style = plateWellStyle.Style
                            dbcell.Value.Icon = plateWellStyle.Icon

                        End If

                    End If
                Next dbcell
            Next plateRow

            Return aPlateDetailsDataDto
        End Function

        ''' <summary>
        ''' The preference is compared with the description text of each WellVisualizationMode
        ''' value. A preference matching none leaves the JSON as Nothing, so the method returns
        ''' Nothing, which the caller treats as no stored style.
        ''' </summary>
        Private Function GetWellStyleObject(aPreference As String, aRndvPlSc As RndvPlSc) As PlateWellStyle

            Dim styleAsJson As String
            Dim styleObject As PlateWellStyle

            Select Case aPreference
                Case EnumExtensions.GetDescription(WellVisualizationMode.Assignment)
                    styleAsJson = aRndvPlSc.STYLE_ASSIGNMENT

                Case EnumExtensions.GetDescription(WellVisualizationMode.Validation)
                    styleAsJson = aRndvPlSc.STYLE_VALIDATION

                Case EnumExtensions.GetDescription(WellVisualizationMode.DataEntry)
                    styleAsJson = aRndvPlSc.STYLE_DATAENTRY
            End Select

            If styleAsJson IsNot Nothing Then
                ' Malformed JSON raises a Json.NET exception that is not caught here, so it ends
                ' the whole GetPlateDetailsData call.
                styleObject = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PlateWellStyle)(styleAsJson, JsonSerializerSettings.Settings())
            End If

            Return styleObject

        End Function

        '''<summary>
        ''' Gets the plate wells layout definition according to Layout that has been imported for the plate type or the Layout referenced in one of the visualisations. 
        ''' A layout is defined as: 
        ''' - a list of columns with FieldNames matching plate or well field names and special Layout fields.
        ''' - a list of preferances that will offer specisic visualisations indormations: Valid wells, Fill Color or Well Opacity
        ''' </summary>
        '''<param name="aPlateId">Plate Id</param>
        '''<param name="aWellLyId">(Alternative) Layout Id</param>
        ''' <remarks>Returns a PlateWellLayoutDefinition instance containing all the published layout informations</remarks>
        Friend Function GetPlateWellLayoutDefinition(ByVal aPlateId As Decimal, ByVal aWellLyId As Decimal?) As PlateWellLayoutDefinition
            ' Despite its name, this holds the whole layout definition: both the column list and
            ' the preference list are filled into it.
            Dim lPlateWellColumnDefinitions As New PlateWellLayoutDefinition

            Dim lPlate = Plate.GetPlate(aPlateId)
            Dim lWellLayoutId As Decimal? = aWellLyId

            ' Throw new Business Exception because in this case the plate type should have well layout defined as Value
            If Not lWellLayoutId.HasValue Then
                ' A null layout id is rejected before any layout query runs.
                Throw New BusinessException(GetTranslatedException("PlateTypeWellLayoutNotDefined"))
            End If

            'get layout header
            Dim lLayoutBL = New Layout.Layout(Session)
            ' Only an active layout is accepted. Its ObjectVersion pins the details read next, so
            ' the columns come from the active version.
            Dim lWellLayoutHeader = lLayoutBL.GetActiveLayout(lWellLayoutId.Value)
            If lWellLayoutHeader Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("NoActivePlateWellLayoutFoundWithID"), (lWellLayoutId)))
            End If

            ' ObjectVersion.Value throws InvalidOperationException if the active header has no
            ' version.
            Dim lLayoutDetailList = lLayoutBL.GetLayoutDetails(lWellLayoutId.Value, lWellLayoutHeader.ObjectVersion.Value)
            lPlateWellColumnDefinitions.PlateWellColumnDefinitions = New List(Of PlateDetailsColumnDefinition)()
            ' Column definitions keep the order in which GetLayoutDetails returns the details, and
            ' that order becomes the order of each well's layout fields.
            For Each lLayoutDetail In lLayoutDetailList
                lPlateWellColumnDefinitions.PlateWellColumnDefinitions.Add(GetColumnDefinitionsForLayoutDetail(lLayoutDetail))
            Next


            'These preferences will be the same as in the WellMap view, they are needed to display the wells.
            lPlateWellColumnDefinitions.LayoutPreferences() = New List(Of WellLayoutPreference)
            'add the preference that shows Current analysis only or st also in the past
            Dim lPref As RndfGetUsLyPrefList_Result = Session.Context.RndfGetUsLyPrefList(EnumExtensions.GetDescription(lWellLayoutHeader.LayoutType), lWellLayoutHeader.ShortDescription, Preferences.DisplayOnlyCurrentRnDSampleAnalysis.ToString()).FirstOrDefault()
            ' The stored function is queried by layout type description, layout short description
            ' and preference name, and only its first row is kept. A missing row just leaves the
            ' preference out, which later surfaces as an exception in
            ' FillInWellMethodCellInformation for the first assigned well.
            If lPref IsNot Nothing Then
                lPlateWellColumnDefinitions.LayoutPreferences.Add(New WellLayoutPreference() With {.PreferenceName = lPref.PREF_NAME, .PreferenceValue = lPref.PREF_VALUE})
            End If

            'add the preference that show the full well location
            lPref = Session.Context.RndfGetUsLyPrefList(EnumExtensions.GetDescription(lWellLayoutHeader.LayoutType), lWellLayoutHeader.ShortDescription, Preferences.ShowFullWellPosition.ToString()).FirstOrDefault()
            ' Absence of this preference makes GetPlateDetailsData throw before any well is
            ' processed.
            If lPref IsNot Nothing Then
                lPlateWellColumnDefinitions.LayoutPreferences.Add(New WellLayoutPreference() With {.PreferenceName = lPref.PREF_NAME, .PreferenceValue = lPref.PREF_VALUE})
            End If

            Return lPlateWellColumnDefinitions
        End Function

        ''' <summary>
        ''' The plate type named by the plate's PT and PT_VERSION carries PLATEHEADER_CF, the custom
        ''' function name resolved next.
        ''' </summary>
        Friend Function GetPlateDetailsHeader(ByVal aPlateId As Decimal) As IPlateHeader
            Dim lPlate As RndvPl = Plate.GetPlate(aPlateId)
            Dim lPlateType As String = Plate.GetPlateType(lPlate.PT, lPlate.PT_VERSION).PLATEHEADER_CF
            Return TryExecutePlateHeaderCustomFunction(aPlateId, lPlateType)
        End Function

        ''' <summary>
        ''' Unlike the style functions, a failure here is fatal. A missing function, or any
        ''' exception thrown inside it, becomes a BusinessException, so GetPlateDetailsData cannot
        ''' finish without row headers.
        ''' </summary>
        Private Function TryExecutePlateHeaderCustomFunction(aPlateId As Decimal, aPlateHeaderCustomFunction As String) As IPlateHeader
            Dim lCustomFunction = CustomFunctionResolver.GetCustomFunction(Of IPlateHeaderCustomFunction)(aPlateHeaderCustomFunction)
            Dim lPlateHeader As IPlateHeader = Nothing
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), aPlateHeaderCustomFunction))
            Else

                Try
                    Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                        lPlateHeader = lCustomFunction.GetPlateHeader(aPlateId)
                    End Using
                Catch ex As Exception
                    Dim message = $"Custom function invocation '{aPlateHeaderCustomFunction}' of type '{GetType(IPlateHeaderCustomFunction).Name}' failed!"
                    Log.Error(message, ex)
                    ' The caught exception is logged with the message above but is not attached to
                    ' the BusinessException, so its details appear only in the log.
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), aPlateHeaderCustomFunction, GetType(IPlateHeaderCustomFunction).Name))
                End Try

            End If

            Return lPlateHeader

        End Function

        Private Function TryExecutePlateStyleCustomFunction(aPlateDetails As IPlateDetailsData, aVizualisationPreference As String, aPlateId As Decimal) As IPlateDetailsData

            Dim retVal As IPlateDetailsData

            Select Case aVizualisationPreference
                Case EnumExtensions.GetDescription(WellVisualizationMode.Assignment)
                    retVal = TryExecuteAssignmentPlateStyleCustomFunction(aPlateDetails, aPlateId)
                Case EnumExtensions.GetDescription(WellVisualizationMode.Validation)
                    retVal = TryExecuteValidationPlateStyleCustomFunction(aPlateDetails, aPlateId)
                Case EnumExtensions.GetDescription(WellVisualizationMode.DataEntry)
                    retVal = TryExecuteDataEntryPlateStyleCustomFunction(aPlateDetails, aPlateId)
                ' Any preference outside the three mode descriptions, an empty one included, falls
                ' back to the assignment style function.
                Case Else
                    retVal = TryExecuteAssignmentPlateStyleCustomFunction(aPlateDetails, aPlateId)
            End Select

            Return retVal
        End Function

        ''' <summary>
        ''' A missing function throws. An exception inside the function is only logged, and the
        ''' details passed in are returned unchanged.
        ''' </summary>
        Private Function TryExecuteAssignmentPlateStyleCustomFunction(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
            Dim lCustomFunction = CustomFunctionResolver.GetCustomFunction(Of IPlateAssignmentStyle)(AssignmentVisualizationCustomFunction)

            If lCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), AssignmentVisualizationCustomFunction))
            Else

                ' Seeding with the input means a throwing custom function hands the caller back
                ' the object it passed in.
                Dim lNewPlateDetails = aPlateDetails

                Try
                    Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                        lNewPlateDetails = lCustomFunction.ResolveStyle(aPlateDetails, aPlateId)
                    End Using
                Catch ex As Exception
                    Dim message = $"Custom function invocation '{AssignmentVisualizationCustomFunction}' of type '{GetType(IPlateAssignmentStyle).Name}' failed!"
                    Log.Error(message, ex)
                End Try

                Return lNewPlateDetails
            End If
        End Function

        ''' <summary>
        ''' Follows the assignment variant, resolving IPlateValidationStyle under its own file name.
        ''' </summary>
        Private Function TryExecuteValidationPlateStyleCustomFunction(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
            Dim lCustomFunction = CustomFunctionResolver.GetCustomFunction(Of IPlateValidationStyle)(ValidationVisualizationCustomFunction)

            If lCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), ValidationVisualizationCustomFunction))
            Else

                Dim lNewPlateDetails = aPlateDetails

                Try
                    Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                        lNewPlateDetails = lCustomFunction.ResolveStyle(aPlateDetails, aPlateId)
                    End Using
                Catch ex As Exception
                    Dim message = $"Custom function invocation '{ValidationVisualizationCustomFunction}' of type '{GetType(IPlateValidationStyle).Name}' failed!"
                    Log.Error(message, ex)
                End Try

                Return lNewPlateDetails
            End If
        End Function

        ''' <summary>
        ''' Follows the assignment variant, resolving IPlateDataEntryStyle under its own file name.
        ''' </summary>
        Private Function TryExecuteDataEntryPlateStyleCustomFunction(aPlateDetails As IPlateDetailsData, aPlateId As Decimal) As IPlateDetailsData
            Dim lCustomFunction = CustomFunctionResolver.GetCustomFunction(Of IPlateDataEntryStyle)(DataEntryVisualizationCustomFunction)

            If lCustomFunction Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionNotFound"), DataEntryVisualizationCustomFunction))
            Else

                Dim lNewPlateDetails = aPlateDetails

                Try
                    Using New CustomCodeStopwatchScope(Session, lCustomFunction)
                        lNewPlateDetails = lCustomFunction.ResolveStyle(aPlateDetails, aPlateId)
                    End Using
                Catch ex As Exception
                    Dim message = $"Custom function invocation '{DataEntryVisualizationCustomFunction}' of type '{GetType(IPlateDataEntryStyle).Name}' failed!"
                    Log.Error(message, ex)
                End Try

                Return lNewPlateDetails
            End If
        End Function

        ''' <summary>
        ''' Adds exactly one WellLayoutField per call. The column's ObjectType picks the source: the
        ''' well's first RndvPlSc row for samples and sample comments, or its first method cell for
        ''' plate method cells. When nothing matches, or the type is none of these three, the field
        ''' is still added, with an empty property name and an empty value.
        ''' </summary>
        Private Sub FillInWellLayoutInformation(aWell As PlateWellDto, aWellLayoutColumn As PlateDetailsColumnDefinition, aAssignedSamples As List(Of RndvPlSc), aAssignedMethodCells As List(Of RndvPlScMeCell))
            Dim lPropertyName As String = String.Empty
            Dim lDTOPropertyName As String = String.Empty
            ' A bare Object has no properties, so GetProp returns an empty string when no branch
            ' replaces it.
            Dim lParentObject As Object = New Object()
            Dim lPropertyValue As String

            'Get the samples that are assigned to the well and their information
            'Only the last sample el of the list is displayed
            Select Case aWellLayoutColumn.ObjectType
                Case ObjectType.Sample
                    ' Matching is by position, so when several sample rows share one position the
                    ' first one returned by the earlier query is used.
                    Dim lSample = (From plsc In aAssignedSamples Where plsc.ROWNR = aWell.RowNo AndAlso plsc.COLNR = aWell.ColumnNo).FirstOrDefault()
                    'No sample in the current well or column not initialized
                    If lSample Is Nothing Then Exit Select
                    lPropertyName = aWellLayoutColumn.PropertyName
                    'Get the column name under which the property has been sent to the client
                    lDTOPropertyName = aWellLayoutColumn.DTOProperty

                    'some properties have been enriched in the DTO (.ie  StatusDescription) to avoid additional lookup, they are not present in this entity
                    'therefore their property name will redirect the parent object of the placeholder
                    Select Case lDTOPropertyName

                        ' Status and life-cycle descriptions are not properties of the sample
                        ' entity. The parent switches to the related RndvSs or RndvLc record and
                        ' the property name to its localized DESCRIPTION, while the field keeps
                        ' the DTO name the client knows.
                        Case Utils.GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(x As SampleHeaderDTO) x.StatusDescription)
                            lParentObject = lSample.RndvSc.RndvSs
                            lPropertyName = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvSs.DESCRIPTION)
                        Case Utils.GetLocalizedPropertyName(Of SampleHeaderDTO, String)(Function(x As SampleHeaderDTO) x.LifeCycleDescription)
                            lParentObject = lSample.RndvSc.RndvLc
                            lPropertyName = Utils.GetLocalizedPropertyName(Of SampleSequenceRecord, String)(Function(x As SampleSequenceRecord) x.RndvLc.DESCRIPTION)
                        Case Else

                            lParentObject = lSample.RndvSc

                    End Select


                ' Comment columns are read straight from the RndvPlSc row rather than from the
                ' sample entity.
                Case ObjectType.SampleComment
                    Dim lSampleComment = (From plsc In aAssignedSamples Where plsc.ROWNR = aWell.RowNo AndAlso plsc.COLNR = aWell.ColumnNo).FirstOrDefault()
                    'No sample in the current well or column not initialized
                    If lSampleComment Is Nothing Then Exit Select
                    lParentObject = lSampleComment
                    lPropertyName = aWellLayoutColumn.PropertyName
                    'Get the column name under which the property has been sent to the client
                    lDTOPropertyName = aWellLayoutColumn.DTOProperty

                ' Like the sample branch, this takes the first method cell at the well's position
                ' and exits with the empty defaults when there is none.
                Case ObjectType.PlateMethodCell
                    Dim lMethodCell = (From plsc In aAssignedMethodCells Where plsc.ROWNR = aWell.RowNo AndAlso plsc.COLNR = aWell.ColumnNo).FirstOrDefault()

                    If lMethodCell Is Nothing Then Exit Select

                    lPropertyName = aWellLayoutColumn.PropertyName
                    lDTOPropertyName = aWellLayoutColumn.DTOProperty

                    ' Here the property name is not redirected: the column's own PropertyName is
                    ' read from the method's RndvSs or RndvLc record.
                    Select Case lDTOPropertyName

                        Case Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, String)(Function(x As MethodHeaderDTO) x.StatusDescription)
                            lParentObject = lMethodCell.RndvScMeCell.RndvScMe.RndvSs
                        Case Utils.GetLocalizedPropertyName(Of MethodHeaderDTO, String)(Function(x As MethodHeaderDTO) x.LifeCycleDescription)
                            lParentObject = lMethodCell.RndvScMeCell.RndvScMe.RndvLc
                        Case Else

                            lParentObject = lMethodCell.RndvScMeCell.RndvScMe

                    End Select

            End Select

            lPropertyValue = GetProp(lParentObject, lPropertyName)

            ' The list is created only when a field is added, so a well that receives no fields
            ' keeps WellLayoutFields as Nothing.
            If aWell.WellLayoutFields Is Nothing Then
                aWell.WellLayoutFields = New List(Of WellLayoutField)
            End If
            ' Editable and EntityType come from the column definition rather than from the entity
            ' found, so even a well with no matching sample reports the column's editability.
            aWell.WellLayoutFields.Add(New WellLayoutField With {.PropertyName = lDTOPropertyName,
                    .Editable = aWellLayoutColumn.Editable,
                    .EntityType = aWellLayoutColumn.ObjectType.ToString(),
                    .Value = lPropertyValue})

        End Sub

        ''' <summary>
        ''' Adds one read-only "ValueS" field per method cell at the well's position, but only when
        ''' the current-analysis preference parses to NullableBool.True; otherwise the well gets no
        ''' method cell values. The preference is checked for every well, so a missing value throws
        ''' on the first assigned well.
        ''' </summary>
        Private Sub FillInWellMethodCellInformation(aWell As PlateWellDto, aAssignedMethodCells As List(Of RndvPlScMeCell), aLayoutPreferences As List(Of WellLayoutPreference))
            Dim lAssignedMethodCells As List(Of RndvPlScMeCell) = (From plsc In aAssignedMethodCells Where plsc.ROWNR = aWell.RowNo AndAlso plsc.COLNR = aWell.ColumnNo).ToList()

            Dim lPrefLayoutDiplayOnlyCurrentSampleAnalysis = aLayoutPreferences.Find(Function(c) c.PreferenceName = Preferences.DisplayOnlyCurrentRnDSampleAnalysis.ToString)

            If lPrefLayoutDiplayOnlyCurrentSampleAnalysis Is Nothing Then Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("PreferenceLayoutTypeNotFound"), LayoutType.PlateWell, Preferences.DisplayOnlyCurrentRnDSampleAnalysis.ToString()))

            Dim lDisplayOnlyCurrentAnalysis As NullableBool
            ' Enum.TryParse is case-sensitive and also accepts any numeric text. Only a value
            ' equal to NullableBool.True adds method cell values, and every other parsed value adds
            ' none.
            If Not [Enum].TryParse(lPrefLayoutDiplayOnlyCurrentSampleAnalysis.PreferenceValue, lDisplayOnlyCurrentAnalysis) Then
                Throw New RnD.Common.Exceptions.BusinessException(String.Format(GetTranslatedException("PreferenceLayoutTypeFailed"), LayoutType.PlateWell, Preferences.DisplayOnlyCurrentRnDSampleAnalysis.ToString()))
            End If

            If lDisplayOnlyCurrentAnalysis = NullableBool.True Then
                For Each lMethodCell In lAssignedMethodCells
                    Dim cell = lMethodCell.RndvScMeCell
                    ' In Visual Basic a string compared with = Nothing is true for both Nothing
                    ' and "", so lValue is never Nothing after this line.
                    Dim lValue = If(cell.VALUE_S = Nothing, String.Empty, cell.VALUE_S)

                    If lMethodCell.RndvScMeCell IsNot Nothing AndAlso lMethodCell.RndvScMeCell.RndvRScMeCell IsNot Nothing Then
                        ' The reanalysis record whose REANALYSIS equals the plate cell's
                        ' REANALYSIS wins over the base value when it holds text. With a base
                        ' value of 5.1 and a matching reanalysis value of 5.3, 5.3 is shown; an
                        ' empty reanalysis value keeps 5.1.
                        Dim lLastReanalysisCell = lMethodCell.RndvScMeCell.RndvRScMeCell.FirstOrDefault(Function(x) x.REANALYSIS = lMethodCell.REANALYSIS)

                        If lLastReanalysisCell IsNot Nothing AndAlso Not lLastReanalysisCell.VALUE_S = Nothing Then lValue = lLastReanalysisCell.VALUE_S
                    End If

                    If aWell.WellLayoutFields Is Nothing Then
                        aWell.WellLayoutFields = New List(Of WellLayoutField)
                    End If

                    If Not String.IsNullOrEmpty(lValue) AndAlso (cell.CELL_TP = CellType.DateControl Or cell.CELL_TP = CellType.DateTimeControl) Then
                        Dim Culture = New Globalization.CultureInfo(Session.UserApplicationCulture)
                        ' Convert.ToDateTime parses the chosen text (the reanalysis value where
                        ' one was taken) with the current thread culture and throws
                        ' FormatException on unparseable text. The result is then written in the
                        ' user's application culture.
                        lValue = Convert.ToDateTime(lValue).ToString(Culture)
                    End If

                    ' The display name prefers DSP_TITLE and falls back to CELL_SHORT_DESC only
                    ' when the title is Nothing, so an empty title is kept.
                    Dim lCellWellLayoutField As WellLayoutField = New WellLayoutField With {.PropertyName = "ValueS",
                              .Editable = False,
                              .EntityType = ObjectType.MethodCell.ToString(),
                              .Value = lValue,
                              .CellName = If(cell.DSP_TITLE Is Nothing, cell.CELL_SHORT_DESC, cell.DSP_TITLE)}
                    aWell.WellLayoutFields.Add(lCellWellLayoutField)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Reads a property by name through reflection and returns its text. A null object, a name
        ''' that matches no property, or a null value all give an empty string.
        ''' </summary>
        Private Function GetProp(aBaseObject As Object, ByVal aPropertyName As String) As String

            If aBaseObject Is Nothing Then
                Return String.Empty
            End If

            ' GetObjectType maps an Entity Framework proxy type back to its entity type, so the
            ' property is found on the mapped class. Non-public instance properties are searched
            ' too.
            Dim propertyInfo = System.Data.Entity.Core.Objects.ObjectContext.GetObjectType(aBaseObject.GetType()).GetProperty(aPropertyName, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic)

            Dim propertyValue As Object = Nothing

            If propertyInfo IsNot Nothing Then

                Dim objProperty As Object = propertyInfo.GetValue(aBaseObject, Nothing)
                If objProperty IsNot Nothing Then

                    'convert date/datetime to culture specific format
                    Dim propertyType As Type = propertyInfo.PropertyType
                    ' Only nullable DateTime and DateTimeOffset properties are reformatted. Their
                    ' text is parsed back with Convert.ToDateTime under the current thread culture
                    ' and then written in the user's application culture. A non-nullable DateTime
                    ' takes the plain ToString branch.
                    If propertyType Is GetType(Nullable(Of DateTimeOffset)) Or propertyType Is GetType(Nullable(Of DateTime)) Then
                        Dim Culture = New Globalization.CultureInfo(Session.UserApplicationCulture)
                        Dim dateTimeValue = Convert.ToDateTime(objProperty.ToString())
                        propertyValue = dateTimeValue.ToString(Culture)
                    Else
                        propertyValue = objProperty.ToString()
                    End If

                End If
            End If

            If propertyValue IsNot Nothing Then
                ' The match is case-sensitive and uses the entity property name, not the DTO name,
                ' so only a property named exactly UNIT is translated.
                If aPropertyName.Equals("UNIT") Then
                    Return UnitPropertyHandler.GetTranslatedUnit(propertyValue.ToString)
                End If
                Return propertyValue.ToString

            Else
                Return String.Empty
            End If
        End Function


        ''' <summary>
        ''' Maps one layout detail to a column definition. The entity property to read comes from
        ''' the object type and the computed selector, while DTOProperty keeps the selector itself
        ''' as the name sent to the client.
        ''' </summary>
        Private Function GetColumnDefinitionsForLayoutDetail(aLayoutDetail As LayoutDetailDTO) As PlateDetailsColumnDefinition

            ' A column is editable unless ColumnProtected is exactly NullableBool.True; any other
            ' value leaves it editable.
            Dim lRetVal As New PlateDetailsColumnDefinition With {.Editable = aLayoutDetail.ColumnProtected <> NullableBool.True, .ObjectType = LayoutHelper.DetermineObjectType(aLayoutDetail), .DTOProperty = aLayoutDetail.ComputedPropertySelector, .ComputedIdSelector = aLayoutDetail.ComputedIdSelector, .Hidden = aLayoutDetail.ColumnHidden, .Title = aLayoutDetail.DisplayTitle}

            lRetVal.PropertyName = LayoutHelper.GetEntityPropertyName(lRetVal.ObjectType, aLayoutDetail.ComputedPropertySelector)
            ' Without the title convention the selector is an empty string rather than Nothing.
            lRetVal.TitlePropertySelector = If(aLayoutDetail.ComputedTitleUsesConvention, LayoutHelper.GetEntityPropertyName(lRetVal.ObjectType, aLayoutDetail.ComputedTitlePropertySelector), "")

            Return lRetVal
        End Function

    End Class
End Namespace
