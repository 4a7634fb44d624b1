Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.BusinessLayer.Interfaces.Worksheet
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Worksheet
    ''' <summary>
    ''' Business object of a worksheet [RndvWs]: its creation from a worksheet type, the samples in
    ''' its rows [RndvWsSc] and the sample methods placed in them [RndvWsScMe], its detail grid,
    ''' and its attributes, access rights and info cards.
    ''' </summary>
    Public Class Worksheet
        Inherits BusinessObject
        Implements IWorksheet

        ''' <summary>
        ''' Status every new object starts in, as for the other operational objects.
        ''' </summary>
        Private Const InitialStatus As Decimal = 1000000D

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Create and read"

        ''' <summary>
        ''' Creates the worksheet from the active version of its type (or the given version),
        ''' with its code, the type's attributes and the info cards of the type's info profiles.
        ''' </summary>
        Public Function CreateWorksheet(aWorksheetType As Decimal?, aWorksheetTypeVersion As Decimal?, taskType As String, task As String, taskFilterDtos As List(Of TaskFilterDTO)) As WorksheetFullDTO Implements IWorksheet.CreateWorksheet
            ' A missing type id fails with the same message as a type that cannot be found.
            If Not aWorksheetType.HasValue Then Throw New BusinessException(GetTranslatedException("WorksheetTypeNotFound"))
            ' -1 is passed as the preferred version when the caller gives none. GetActiveVersion
            ' then decides which version of the type is read.
            Dim lTypeVersion = VersionValidator.GetActiveVersion(Of RndvWt)(aWorksheetType.Value, If(aWorksheetTypeVersion, -1D))
            Dim lType = Session.Context.RndvWt.FirstOrDefault(Function(x) x.WT = aWorksheetType.Value AndAlso x.VERSION = lTypeVersion)
            If lType Is Nothing Then Throw New BusinessException(GetTranslatedException("WorksheetTypeNotFound"))

            ' Worksheet-wide defaults held in the session cache: the default life cycle used when
            ' the type names none, and the history logging setting.
            Dim lObjects As RndvObjects = Session.Cache.GetRndvObjects(ObjectType.Worksheet, Session.Context)
            ' Most header fields are copied from the type version. The id comes from the sequence
            ' generator, the status starts at InitialStatus, and SC_COUNTER starts at 0 because no
            ' sample has been placed yet.
            Dim lWorksheet As New RndvWs With {
                .WS = SequenceGenerator.GetSequence(Of RndvWs)(),
                .WT = lType.WT,
                .WT_VERSION = lType.VERSION,
                .DESCRIPTION = lType.DESCRIPTION,
                .MIN_ROWS = lType.MIN_ROWS,
                .MAX_ROWS = lType.MAX_ROWS,
                .VALID_CF = lType.VALID_CF,
                .DESCR_DOC = lType.DESCR_DOC,
                .DESCR_DOC_VERSION = lType.DESCR_DOC_VERSION,
                .WS_CLASS = lType.WT_CLASS,
                .ALLOW_ANY_IP = lType.ALLOW_ANY_IP,
                .LC = If(lType.WS_LC, lObjects.DEF_LC),
                .LOG_HS = lObjects.LOG_HS,
                .SS = InitialStatus,
                .ALLOW_MODIFY = AllowModify.Yes,
                .ACTIVE = NullableBool.True,
                .COMPLETE = NullableBool.False,
                .SC_COUNTER = 0D,
                .CREATION_DATE = TimeZone.ClientTimeZoneNow(),
                .CREATED_BY = Session.User.UserId}
            ' The type's own life-cycle version is used only when the type names both a life cycle
            ' and its version. Otherwise the cache is asked for the current version of the life
            ' cycle chosen above, which is the type's or the default. A result of 0 leaves
            ' LC_VERSION unset.
            Dim lLifeCycleVersion As Decimal = If(lType.WS_LC.HasValue AndAlso lType.WS_LC_VERSION.HasValue, lType.WS_LC_VERSION.Value, Session.Cache.GetCurrentLifeCycleVersion(lWorksheet.LC, Session.Context))
            If lLifeCycleVersion <> 0D Then lWorksheet.LC_VERSION = lLifeCycleVersion

            ' The DTO is mapped from the header before WS_VALUE is filled, and it is that DTO,
            ' together with the type, that the code generator receives.
            Dim lResult As WorksheetFullDTO = ToFullDto(lWorksheet)
            lWorksheet.WS_VALUE = CodeGenerator.Generate(lResult, lType, TimeZone.ClientTimeZoneNow())
            ' WHAT is set before the row is added, so the new row is stored with the
            ' worksheet-created code.
            lWorksheet.WHAT = What.WorksheetCreated.GetDescription()
            Session.Context.RndvWs.AddFast(Session.Context, lWorksheet)

            ' Attributes are added only once the worksheet row is in the context. Their DTOs go
            ' into the result.
            lResult.Attributes = Attributes.AddAttributes(lWorksheet, lType).ToList()

            ' The stub gives the info-card initializer the worksheet id, the type and its version
            ' as the template, and the generated code as the short description. InitializeDetails
            ' with ModifyFlag.Create builds the cards, and CreateDetails stores them.
            Dim lParams As New InitializerStub() With {
                .WorksheetId = lWorksheet.WS,
                .Template = lType.WT,
                .TemplateVersion = lType.VERSION,
                .ShortDescription = lWorksheet.WS_VALUE}
            Dim lCreatedInfoCards As IEnumerable(Of InfoCardFullDTO) = InfoCards.CreateDetails(InfoCards.InitializeDetails(lParams, ModifyFlag.Create))
            lResult.InfoCards = lCreatedInfoCards.ToList()
            ' A new worksheet has no access rights or samples, so the result carries empty lists
            ' rather than Nothing.
            lResult.AccessRights = New List(Of AccessRightDTO)
            lResult.Samples = New List(Of SampleFullDTO)
            Return lResult
        End Function

        Public Function GetFull(aWorksheetId As Decimal?) As WorksheetFullDTO Implements IWorksheet.GetFull
            ' aWorksheetId.Value throws when no id is given. GetWorksheet throws a business
            ' exception when the id is unknown.
            Dim lResult As WorksheetFullDTO = ToFullDto(GetWorksheet(aWorksheetId.Value))
            lResult.Attributes = Attributes.GetHeaders(aWorksheetId).ToList()
            lResult.InfoCards = InfoCards.GetAll(aWorksheetId).ToList()
            lResult.AccessRights = AccessRights.GetHeaders(aWorksheetId)
            Return lResult
        End Function

        ''' <summary>
        ''' The header, attributes and access rights; the info cards are left empty, to be read
        ''' lazily.
        ''' </summary>
        Public Function GetInfoDetailsLazy(aWorksheetId As Decimal) As WorksheetFullDTO Implements IWorksheet.GetInfoDetailsLazy
            ' Same as GetFull, except that the info cards are not queried.
            Dim lResult As WorksheetFullDTO = ToFullDto(GetWorksheet(aWorksheetId))
            lResult.Attributes = Attributes.GetHeaders(aWorksheetId).ToList()
            lResult.InfoCards = New List(Of InfoCardFullDTO)
            lResult.AccessRights = AccessRights.GetHeaders(aWorksheetId)
            Return lResult
        End Function

        Public Function GetHeader(aWorksheetId As Decimal) As WorksheetHeaderDTO Implements IWorksheet.GetHeader
            ' The full DTO is returned as its header type, so callers see only the header fields.
            Return ToFullDto(GetWorksheet(aWorksheetId))
        End Function

        ''' <summary>
        ''' The row numbers from 1 to the worksheet's MAX_ROWS that hold no sample.
        ''' </summary>
        Public Function GetWorksheetFreeRows(aWorksheetId As Decimal) As List(Of Decimal) Implements IWorksheet.GetWorksheetFreeRows
            Dim lWorksheet = GetWorksheet(aWorksheetId)
            ' Includes rows added in this session but not yet saved, so the free list matches what
            ' AssignSample will accept.
            Dim lUsedRows = UsedRows(aWorksheetId)
            Dim lFreeRows As New List(Of Decimal)
            ' E.g. MAX_ROWS 5 with rows 1 and 3 used gives 2, 4, 5. With MAX_ROWS 0 the loop does
            ' not run and the list is empty.
            For lRow As Decimal = 1D To lWorksheet.MAX_ROWS
                If Not lUsedRows.Contains(lRow) Then lFreeRows.Add(lRow)
            Next
            Return lFreeRows
        End Function

        Public Function GetSamples(aWorksheetId As Decimal?) As IQueryable(Of Decimal?) Implements IWorksheet.GetSamples
            ' Returns an unexecuted query, run against the database when enumerated. Rows added to
            ' the context but not saved are not included. Samples come back in row order.
            Return Session.Context.RndvWsSc.Where(Function(x) x.WS = aWorksheetId.Value).OrderBy(Function(x) x.ROWNR).Select(Function(x) x.SC)
        End Function

        ''' <summary>
        ''' The row of the sample on the worksheet, or Nothing when the sample is not on it.
        ''' </summary>
        Public Function FindSample(aWorksheetId As Decimal, aSampleId As Decimal) As WorksheetDetailsRowDTO Implements IWorksheet.FindSample
            ' A database query, so a row added in this session and not yet saved is not found.
            Dim lRow = Session.Context.RndvWsSc.FirstOrDefault(Function(x) x.WS = aWorksheetId AndAlso x.SC = aSampleId)
            If lRow Is Nothing Then Return Nothing
            Return New WorksheetDetailsRowDTO With {.WorkSheetID = lRow.WS, .SampleID = lRow.SC, .RowNumber = lRow.ROWNR}
        End Function

        ''' <summary>
        ''' The open (active, not completed) worksheets of each active worksheet type, with the
        ''' rows each has left.
        ''' </summary>
        Public Function GetWorksheetsForMethodAssignment(aMethodIdSets As List(Of MethodKeys)) As WorksheetsWorksheetTypes Implements IWorksheet.GetWorksheetsForMethodAssignment
            Dim lResult As New WorksheetsWorksheetTypes With {.WorksheetTypes = New List(Of WorksheetTypeForWorklistDTO)}
            ' The types are materialized first, so the queries inside the loop run one after
            ' another. The type id is copied into a local so the lambda captures a plain value.
            For Each lType In Session.Context.RndvWt.Where(Function(x) x.ACTIVE = NullableBool.True).ToList()
                Dim lTypeId = lType.WT
                ' Open worksheets of this type: active, with COMPLETE not True.
                Dim lWorksheets = Session.Context.RndvWs.Where(Function(x) x.WT = lTypeId AndAlso x.ACTIVE = NullableBool.True AndAlso x.COMPLETE <> NullableBool.True).ToList()
                Dim lTypeDto As New WorksheetTypeForWorklistDTO With {.Id = lType.WT, .Version = lType.VERSION, .ShortDescription = lType.SHORT_DESC, .TotalSlots = lType.MAX_ROWS,
                                                                      .WorkSheets = New List(Of WorksheetForMethodAssignmentDTO)}
                For Each lWorksheet In lWorksheets
                    lTypeDto.WorkSheets.Add(New WorksheetForMethodAssignmentDTO With {
                        .Id = lWorksheet.WS,
                        .ShortDescription = lWorksheet.WS_VALUE,
                        .WorksheetTypeShortDescription = lType.SHORT_DESC,
                        .Status = If(lWorksheet.RndvSs IsNot Nothing, lWorksheet.RndvSs.DESCRIPTION, Nothing),
                        .TotalSlots = lWorksheet.MAX_ROWS,
                        .FreeSlots = CInt(lWorksheet.MAX_ROWS) - UsedRows(lWorksheet.WS).Count})
                Next
                lResult.WorksheetTypes.Add(lTypeDto)
            Next
            Return lResult
        End Function

#End Region

#Region "Samples and methods"

        ''' <summary>
        ''' Puts the sample in the row. Row 0 takes the first free row; a used row and the rows
        ''' below it move one row down.
        ''' </summary>
        Public Sub AssignSample(aWorksheetId As Decimal?, aRowNr As Decimal, aSampleId As Decimal) Implements IWorksheet.AssignSample
            Dim lWorksheet = GetWorksheet(aWorksheetId.Value)
            CheckAuthorization(lWorksheet.WS)
            ' The sample must exist before it can be placed.
            If Session.Context.RndvSc.FindFast(Session.Context, aSampleId) Is Nothing Then Throw New BusinessException(GetTranslatedException("SampleNotFound"))
            ' A sample already on the worksheet is left where it is, and nothing is added. This
            ' check is a database query.
            If Session.Context.RndvWsSc.Any(Function(x) x.WS = lWorksheet.WS AndAlso x.SC = aSampleId) Then Return

            Dim lUsedRows = UsedRows(lWorksheet.WS)
            Dim lRow = aRowNr
            ' Row 0 takes the lowest unused row counting up from 1, e.g. rows 1, 2 and 4 used
            ' gives row 3.
            If lRow = 0D Then
                lRow = 1D
                While lUsedRows.Contains(lRow)
                    lRow += 1D
                End While
            ElseIf lUsedRows.Contains(lRow) Then
                MoveRowsDown(lWorksheet.WS, lRow)
            End If
            ' The limit is checked after the first-free search and after any move, e.g. MAX_ROWS 3
            ' with rows 1 to 3 used makes row 0 resolve to 4, which throws.
            If lRow > lWorksheet.MAX_ROWS Then Throw New BusinessException(GetTranslatedException("WorksheetFull"))

            Dim lWsSc As New RndvWsSc With {.WS = lWorksheet.WS, .ROWNR = lRow, .SC = aSampleId}
            lWsSc.WHAT = What.WorkSheetRowAdded.GetDescription()
            Session.Context.RndvWsSc.AddFast(Session.Context, lWsSc)
            ' SC_COUNTER counts the samples placed; RemoveRow decrements it.
            lWorksheet.SC_COUNTER += 1D
        End Sub

        ''' <summary>
        ''' Places each method in the row of its sample, not at a fixed position.
        ''' </summary>
        Public Sub AssignMethods(aWorksheetId As Decimal, aMethods As List(Of MethodKeys)) Implements IWorksheet.AssignMethods
            For Each lMethod In aMethods
                Dim lSampleId = lMethod.SampleId
                ' A database query. When the sample has no row yet, it is placed in the first free
                ' row. That new row is then read from Local because it is only in the context.
                Dim lRow = Session.Context.RndvWsSc.FirstOrDefault(Function(x) x.WS = aWorksheetId AndAlso x.SC = lSampleId)
                If lRow Is Nothing Then
                    AssignSample(aWorksheetId, 0D, lSampleId.Value)
                    lRow = Session.Context.RndvWsSc.Local.First(Function(x) x.WS = aWorksheetId AndAlso x.SC = lSampleId)
                End If
                ' Methods placed through this path get FIXED_POSITION False, unlike the True
                ' default of AssignMethod.
                AssignMethod(aWorksheetId, lRow.ROWNR, lMethod, NullableBool.False)
            Next
        End Sub

        Public Sub AssignMethod(aWorksheetId As Decimal?, aRowNr As Decimal, aMethod As MethodKeys, Optional aDefaultFixedPosition As NullableBool = NullableBool.True) Implements IWorksheet.AssignMethod
            Dim lWorksheet = GetWorksheet(aWorksheetId.Value)
            CheckAuthorization(lWorksheet.WS)
            ' The sample method must exist under all seven key parts of aMethod.
            Dim lScMe = Session.Context.RndvScMe.FindFast(Session.Context, aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.MethodId, aMethod.MethodNode)
            If lScMe Is Nothing Then Throw New BusinessException(GetTranslatedException("MethodNotFound"))
            ' A method already on the worksheet is not added a second time, and no error is
            ' raised.
            If FindMethods(lWorksheet.WS, aMethod).Any() Then Return

            ' Keys and REANALYSIS are copied from the sample method row. The row number is taken
            ' from the caller as given.
            Dim lWsScMe As New RndvWsScMe With {
                .WS = lWorksheet.WS, .ROWNR = aRowNr, .SC = lScMe.SC, .PG = lScMe.PG, .PGNODE = lScMe.PGNODE, .PA = lScMe.PA, .PANODE = lScMe.PANODE,
                .ME = lScMe.ME, .MENODE = lScMe.MENODE, .REANALYSIS = lScMe.REANALYSIS, .FIXED_POSITION = aDefaultFixedPosition}
            lWsScMe.WHAT = What.MethodAssignedToWorksheet.GetDescription()
            Session.Context.RndvWsScMe.AddFast(Session.Context, lWsScMe)
        End Sub

        ''' <summary>
        ''' Sets the fixed-position flag of the given method on the worksheet, or of all its
        ''' methods when no method is given.
        ''' </summary>
        Public Sub SetFixedPosition(aWorksheetId As Decimal?, aFixedPosition As NullableBool, Optional aMethod As MethodKeys = Nothing) Implements IWorksheet.SetFixedPosition
            Dim lWorksheet = GetWorksheet(aWorksheetId.Value)
            CheckAuthorization(lWorksheet.WS)
            ' With no method given, every method of the worksheet is changed. Otherwise only the
            ' matching rows change. The flag is set on tracked entities and takes effect when the
            ' context is saved.
            Dim lMethods = If(aMethod Is Nothing, Session.Context.RndvWsScMe.Where(Function(x) x.WS = lWorksheet.WS).ToList(), FindMethods(lWorksheet.WS, aMethod))
            For Each lWsScMe In lMethods
                lWsScMe.FIXED_POSITION = aFixedPosition
            Next
        End Sub

        Public Sub RemoveMethod(aWorksheetId As Decimal?, aMethod As MethodKeys) Implements IWorksheet.RemoveMethod
            Dim lWorksheet = GetWorksheet(aWorksheetId.Value)
            CheckAuthorization(lWorksheet.WS)
            ' WHAT is set before each removal so the deletion is recorded with the method-deleted
            ' code.
            For Each lWsScMe In FindMethods(lWorksheet.WS, aMethod)
                lWsScMe.WHAT = What.WorksheetMethodDeleted.GetDescription()
                Session.Context.RndvWsScMe.RemoveFast(Session.Context, lWsScMe)
            Next
        End Sub

        ''' <summary>
        ''' Takes the sample and its methods out of the row.
        ''' </summary>
        Public Sub RemoveRow(aWorksheetId As Decimal, aSampleId As Decimal, aRow As Decimal) Implements IWorksheet.RemoveRow
            Dim lWorksheet = GetWorksheet(aWorksheetId)
            CheckAuthorization(lWorksheet.WS)
            ' The row's methods are removed before the row itself. Matching on WS, SC and ROWNR
            ' together means a mismatched sample and row removes nothing.
            For Each lWsScMe In Session.Context.RndvWsScMe.Where(Function(x) x.WS = aWorksheetId AndAlso x.SC = aSampleId AndAlso x.ROWNR = aRow).ToList()
                lWsScMe.WHAT = What.WorksheetMethodDeleted.GetDescription()
                Session.Context.RndvWsScMe.RemoveFast(Session.Context, lWsScMe)
            Next
            Dim lWsSc = Session.Context.RndvWsSc.FirstOrDefault(Function(x) x.WS = aWorksheetId AndAlso x.SC = aSampleId AndAlso x.ROWNR = aRow)
            If lWsSc IsNot Nothing Then
                lWsSc.WHAT = What.WorksheetRowDeleted.GetDescription()
                Session.Context.RndvWsSc.RemoveFast(Session.Context, lWsSc)
                ' The counter is kept from going below 0.
                If lWorksheet.SC_COUNTER > 0D Then lWorksheet.SC_COUNTER -= 1D
            End If
        End Sub

#End Region

#Region "Update"

        ''' <summary>
        ''' Updates the header, then the attributes, the access rights and the info cards.
        ''' </summary>
        Public Sub UpdateWorksheet(aNewWorksheet As WorksheetFullDTO, aOldWorksheet As WorksheetFullDTO) Implements IWorksheet.UpdateWorksheet
            ' Authorization is checked before anything is read or changed; ID.Value throws when
            ' the DTO has no id.
            CheckAuthorization(aNewWorksheet.ID.Value)
            Dim lComparer = CompareObjectsUtils.GetObjectComparer(GetType(WorksheetHeaderDTO))
            ' Only the header fields are compared, through the casts to WorksheetHeaderDTO. The
            ' header row is loaded and changed only when a difference is found, so an unchanged
            ' header is not marked updated.
            If lComparer.Compare(CType(aNewWorksheet, WorksheetHeaderDTO), CType(aOldWorksheet, WorksheetHeaderDTO)).Differences.Any() Then
                Dim lWorksheet = GetWorksheet(aNewWorksheet.ID.Value)
                lWorksheet.DESCRIPTION = aNewWorksheet.Description
                lWorksheet.DUE_DATE = aNewWorksheet.DueDate
                lWorksheet.PRIORITY = aNewWorksheet.Priority
                lWorksheet.RESPONSIBLE = aNewWorksheet.Responsible
                lWorksheet.EXEC_START_DATE = aNewWorksheet.ExecutionStartDate
                lWorksheet.EXEC_END_DATE = aNewWorksheet.ExecutionEndDate
                lWorksheet.DATE1 = aNewWorksheet.Date1
                lWorksheet.DATE2 = aNewWorksheet.Date2
                lWorksheet.DATE3 = aNewWorksheet.Date3
                lWorksheet.DATE4 = aNewWorksheet.Date4
                lWorksheet.DATE5 = aNewWorksheet.Date5
                lWorksheet.LAST_COMMENT = aNewWorksheet.LastComment
                lWorksheet.WHAT = What.WorksheetUpdated.GetDescription()
            End If

            ' Attributes and access rights are always passed both states, whether the header
            ' changed or not. Info cards are passed only when both DTOs carry a card list.
            Attributes.UpdateAttributes(aNewWorksheet, aOldWorksheet)
            AccessRights.UpdateAccessRights(aNewWorksheet, aOldWorksheet)
            If aNewWorksheet.InfoCards IsNot Nothing AndAlso aOldWorksheet.InfoCards IsNot Nothing Then
                InfoCards.UpdateInfoCards(aNewWorksheet.InfoCards.ToList(), aOldWorksheet.InfoCards.ToList(), aNewWorksheet.ID, aNewWorksheet)
            End If
        End Sub

        ''' <summary>
        ''' Writes the edited method cells of the detail grid to their sample method cells
        ''' [RndvScMeCell], found by the keys each cell carries.
        ''' </summary>
        Public Sub UpdateWorksheetDetails(aWorksheetId As Decimal, aWorksheetDetailsSavableDataDTO As WorksheetDetailsSavableDataDTO) Implements IWorksheet.UpdateWorksheetDetails
            CheckAuthorization(aWorksheetId)
            ' Authorization is checked first, even when there is nothing to save.
            If aWorksheetDetailsSavableDataDTO Is Nothing OrElse aWorksheetDetailsSavableDataDTO.Rows Is Nothing Then Return
            ' The property names in MethodCellIds index each cell's Id. These are the same names
            ' the detail data source uses when it fills the grid in GetWorksheetDetailsData.
            Dim lIds As New WorksheetDetailsDataSource.EntityIdPropertyNames()
            For Each lRow In aWorksheetDetailsSavableDataDTO.Rows
                ' A row without cells counts as empty. Only method cells that carry ids are
                ' written.
                For Each lCell In If(lRow.Cells, New List(Of WorksheetDetailsSavableDataDTO.CellDTO)).Where(Function(x) x.ObjectType = ObjectType.MethodCell AndAlso x.Id IsNot Nothing)
                    Dim lKeys = lIds.MethodCellIds
                    Dim lMethodCell = Session.Context.RndvScMeCell.FindFast(Session.Context, lRow.SampleId,
                        lCell.Id(lKeys.ParameterGroupIdProperty), lCell.Id(lKeys.ParameterGroupNodeProperty), lCell.Id(lKeys.ParameterIdProperty), lCell.Id(lKeys.ParameterNodeProperty),
                        lCell.Id(lKeys.MethodIdProperty), lCell.Id(lKeys.MethodNodeProperty), lCell.Id(lKeys.CellIdProperty), lCell.Id(lKeys.CellNodeProperty))
                    ' A cell whose keys match no sample method cell is skipped without error.
                    If lMethodCell Is Nothing Then Continue For
                    ' All five value fields are overwritten, including with Nothing when the grid
                    ' sends no value.
                    lMethodCell.VALUE_S = lCell.Value
                    lMethodCell.VALUE_F = lCell.NumericValue
                    lMethodCell.VALUE_R = lCell.RawValue
                    lMethodCell.EQ = lCell.Equipment
                    lMethodCell.EQ_VERSION = lCell.EquipmentVersion
                    lMethodCell.WHAT = What.WorksheetUpdated.GetDescription()
                Next
            Next
        End Sub

        ''' <summary>
        ''' Marks the worksheet complete and records the end of its execution.
        ''' </summary>
        Public Sub CompleteWorksheet(aId As Decimal) Implements IWorksheet.CompleteWorksheet
            ' The worksheet is loaded before authorization, so an unknown id fails with
            ' WorksheetNotFound first.
            Dim lWorksheet = GetWorksheet(aId)
            CheckAuthorization(aId)
            lWorksheet.COMPLETE = NullableBool.True
            ' An end date that is already set is kept.
            If Not lWorksheet.EXEC_END_DATE.HasValue Then lWorksheet.EXEC_END_DATE = TimeZone.ClientTimeZoneNow()
            lWorksheet.WHAT = What.WorksheetUpdated.GetDescription()
        End Sub

        Friend Sub CheckRequiredComments(aNewWorksheet As WorksheetFullDTO, aWsId As Decimal?) Implements IWorksheet.CheckRequiredComments
            ' Comment checks run only when the DTO carries info cards.
            If aNewWorksheet.InfoCards IsNot Nothing Then
                InfoCards.CheckCommentRequired(aNewWorksheet.InfoCards.ToList(), aWsId)
            End If
        End Sub

#End Region

#Region "Detail grid"

        Public Function GetWorksheetDetailsHeader(aWorksheetId As Decimal) As RnDSuiteGridHeaderDTO Implements IWorksheet.GetWorksheetDetailsHeader
            ' The column set is read once and turned into the grid header.
            Return New WorksheetDetailsHeaderSource().PopulateHeader(DetailsReader.GetWorksheetDetailsHeader(aWorksheetId))
        End Function

        Public Function GetWorksheetDetailsData(aWorksheetId As Decimal, aSkip As Integer, aTake As Integer) As WorksheetDetailsDataDTO Implements IWorksheet.GetWorksheetDetailsData
            ' The same column list drives both the data query and the DTO shaping, so the data
            ' cells line up with the header columns. aSkip and aTake page the rows.
            Dim lColumns = DetailsReader.GetWorksheetDetailsHeader(aWorksheetId)
            Dim lSource As New WorksheetDetailsDataSource(Session, lColumns, New WorksheetDetailsDataSource.EntityIdPropertyNames()) With {
                .WorksheetDetailsData = DetailsReader.GetWorksheetDetailsData(aWorksheetId, aSkip, aTake, lColumns)}
            lSource.PopulateDto(aSkip, aTake)
            Return lSource.WorksheetDetailsDataDTO
        End Function

#End Region

#Region "Info cards"

        ''' <summary>
        ''' The info profiles of the worksheet's type that have no info card on the worksheet yet.
        ''' </summary>
        Public Function GetConfiguredInfoProfiles(aID As Decimal, Optional aVersion As Decimal = 0) As List(Of InfoProfileHeaderDTO) Implements IWorksheet.GetConfiguredInfoProfiles
            Dim lWorksheet = GetWorksheet(aID)
            Dim lInfoProfiles As New List(Of InfoProfileHeaderDTO)
            ' WT.Value and WT_VERSION.Value throw when the worksheet has no type or version
            ' recorded.
            For Each lWtIp In Session.Context.RndvWtIp.Where(Function(x) x.WT = lWorksheet.WT.Value AndAlso x.VERSION = lWorksheet.WT_VERSION.Value).ToList()
                Dim lIpId = lWtIp.IP
                ' A profile is skipped when the worksheet already has a card with that profile id,
                ' or when the type lists the profile more than once.
                If Session.Context.RndvWsIc.Any(Function(x) x.WS = aID AndAlso x.IC = lIpId) OrElse lInfoProfiles.Any(Function(x) x.ID.Value = lIpId) Then Continue For
                ' Only active info profiles are offered.
                Dim lInfoProfile = Session.Context.RndvIp.Where(Function(x) x.IP = lIpId AndAlso x.ACTIVE = NullableBool.True).FirstOrDefault()
                If lInfoProfile Is Nothing Then Continue For
                Dim lInfoProfileToAdd As New InfoProfileHeaderDTO
                CustomMapper.Map(lInfoProfile, lInfoProfileToAdd)
                lInfoProfiles.Add(lInfoProfileToAdd)
            Next
            Return lInfoProfiles
        End Function

        Public Function AddInfoCards(aInfoProfiles As List(Of GenericDTOKeys), aId As Decimal, Optional aVersion As Decimal = 0) As AssignInfoCardResponseDTO Implements IWorksheet.AddInfoCards
            Dim lWorksheet = GetWorksheet(aId)
            ' Unlike creation, this stub carries only the worksheet id and its code, with no
            ' template.
            Dim lInitData As New InitializerStub With {.WorksheetId = aId, .ShortDescription = lWorksheet.WS_VALUE}
            Return InfoCards.CreateInfoCards(aInfoProfiles, lInitData)
        End Function

        Public Sub DeleteInfoCard(aInfoCard As InfoCardHeaderDTO) Implements IWorksheet.DeleteInfoCard
            InfoCards.DeleteInfoCard(aInfoCard)
        End Sub

#End Region

#Region "Helpers"

        Friend Function GetWorksheet(aWorksheetId As Decimal) As RndvWs
            Dim lWorksheet = Session.Context.RndvWs.FindFast(Session.Context, aWorksheetId)
            ' Every operation that takes a worksheet id goes through here, so an unknown id always
            ' ends in WorksheetNotFound.
            If lWorksheet Is Nothing Then Throw New BusinessException(GetTranslatedException("WorksheetNotFound"))
            Return lWorksheet
        End Function

        Private Function ToFullDto(aWorksheet As RndvWs) As WorksheetFullDTO
            Return mToFullDto(aWorksheet)
        End Function
        ''' <summary>
        ''' The mapping expression is compiled once for the class and shared by all instances.
        ''' </summary>
        Private Shared ReadOnly mToFullDto As Func(Of RndvWs, WorksheetFullDTO) = CustomMapper.RndvWs_FullDto.Compile()

        Private Sub CheckAuthorization(aWorksheetId As Decimal)
            Dim lAuthorization = Session.Authorizer.GetWorksheetAuthorization(aWorksheetId)
            ' The authorizer's own message is passed on to the caller.
            If Not lAuthorization.IsAuthorized Then Throw New BusinessException(lAuthorization.AuthorizationResultMessage)
        End Sub

        ''' <summary>
        ''' The rows in use, saved or added in this session.
        ''' </summary>
        Private Function UsedRows(aWorksheetId As Decimal) As HashSet(Of Decimal)
            ' Rows saved in the database are combined with rows tracked in the context, so rows
            ' added in this session count as used. A row removed in this session but not yet saved
            ' is still returned by the database query, so it still counts as used.
            Dim lRows As New HashSet(Of Decimal)(Session.Context.RndvWsSc.Where(Function(x) x.WS = aWorksheetId).Select(Function(x) x.ROWNR))
            lRows.UnionWith(Session.Context.RndvWsSc.Local.Where(Function(x) x.WS = aWorksheetId).Select(Function(x) x.ROWNR))
            Return lRows
        End Function

        ''' <summary>
        ''' Moves the samples and methods of the row and of the rows below it one row down. The row
        ''' number is part of the key, so each moved row is replaced by a copy one row lower, from
        ''' the bottom up.
        ''' </summary>
        Private Sub MoveRowsDown(aWorksheetId As Decimal, aFromRow As Decimal)
            ' Works from the bottom up, so a row is only copied onto a row number whose own row
            ' has already been moved. E.g. moving from row 2 with rows 2 and 3 used copies row 3
            ' to 4 first, then row 2 to 3.
            For Each lWsSc In Session.Context.RndvWsSc.Where(Function(x) x.WS = aWorksheetId AndAlso x.ROWNR >= aFromRow).OrderByDescending(Function(x) x.ROWNR).ToList()
                ' The row's methods are read before the row is replaced. Each is copied with all
                ' its keys and its fixed flag, one row lower, and the original is removed.
                Dim lMethods = Session.Context.RndvWsScMe.Where(Function(x) x.WS = aWorksheetId AndAlso x.ROWNR = lWsSc.ROWNR).ToList()
                Session.Context.RndvWsSc.AddFast(Session.Context, New RndvWsSc With {.WS = lWsSc.WS, .ROWNR = lWsSc.ROWNR + 1D, .SC = lWsSc.SC, .WHAT = What.WorkSheetRowAdded.GetDescription()})
                For Each lMethod In lMethods
                    Session.Context.RndvWsScMe.AddFast(Session.Context, New RndvWsScMe With {
                        .WS = lMethod.WS, .ROWNR = lMethod.ROWNR + 1D, .SC = lMethod.SC, .PG = lMethod.PG, .PGNODE = lMethod.PGNODE, .PA = lMethod.PA, .PANODE = lMethod.PANODE,
                        .ME = lMethod.ME, .MENODE = lMethod.MENODE, .REANALYSIS = lMethod.REANALYSIS, .FIXED_POSITION = lMethod.FIXED_POSITION,
                        .WHAT = What.MethodAssignedToWorksheet.GetDescription()})
                    Session.Context.RndvWsScMe.RemoveFast(Session.Context, lMethod)
                Next
                Session.Context.RndvWsSc.RemoveFast(Session.Context, lWsSc)
            Next
        End Sub

        Private Function FindMethods(aWorksheetId As Decimal, aMethod As MethodKeys) As List(Of RndvWsScMe)
            ' Every key part is read with .Value, so all seven parts of aMethod must be set.
            Return Session.Context.RndvWsScMe.Where(Function(x) x.WS = aWorksheetId AndAlso x.SC = aMethod.SampleId.Value AndAlso x.PG = aMethod.ParameterGroup.Value AndAlso x.PGNODE = aMethod.ParameterGroupNode.Value AndAlso
                                                        x.PA = aMethod.Parameter.Value AndAlso x.PANODE = aMethod.ParameterNode.Value AndAlso x.ME = aMethod.MethodId.Value AndAlso x.MENODE = aMethod.MethodNode.Value).ToList()
        End Function

#End Region

#Region "Sub-objects"

        Private mWorksheetAttributes As WorksheetAttributes
        Private ReadOnly Property Attributes As WorksheetAttributes
            Get
                ' Each helper is created on first use with this object's session and then reused
                ' for the object's lifetime.
                If mWorksheetAttributes Is Nothing Then mWorksheetAttributes = New WorksheetAttributes(Session)
                Return mWorksheetAttributes
            End Get
        End Property

        Private mWorksheetAccessRights As WorksheetAccessRights
        Private ReadOnly Property AccessRights As WorksheetAccessRights
            Get
                If mWorksheetAccessRights Is Nothing Then mWorksheetAccessRights = New WorksheetAccessRights(Session)
                Return mWorksheetAccessRights
            End Get
        End Property

        Private mWorksheetInfoCards As WorksheetInfoCards
        Private ReadOnly Property InfoCards As WorksheetInfoCards
            Get
                If mWorksheetInfoCards Is Nothing Then mWorksheetInfoCards = New WorksheetInfoCards(Session)
                Return mWorksheetInfoCards
            End Get
        End Property

        Private mCodeGenerator As WorksheetCodeGenerator
        Private ReadOnly Property CodeGenerator As WorksheetCodeGenerator
            Get
                If mCodeGenerator Is Nothing Then mCodeGenerator = New WorksheetCodeGenerator(Session)
                Return mCodeGenerator
            End Get
        End Property

        Private mDetailsReader As WorksheetDetailsReader
        Private ReadOnly Property DetailsReader As WorksheetDetailsReader
            Get
                If mDetailsReader Is Nothing Then mDetailsReader = New WorksheetDetailsReader(Session)
                Return mDetailsReader
            End Get
        End Property

        Private mTimeZone As Timezone.TimeZone
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

#End Region

    End Class
End Namespace
