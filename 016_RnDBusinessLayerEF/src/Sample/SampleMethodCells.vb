Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    ''' <summary>
    ''' The cells of a sample method (RndvScMeCell): created from the method definition's cells
    ''' (RndvMtCell), read, updated, evaluated and validated; values fed in from parameters
    ''' (RndvScMeCellInput) are kept up to date. Output propagation is SampleMethodCellOutputPropagation's.
    ''' </summary>
    Public Class SampleMethodCells
        Inherits BusinessObject
        Implements ISampleMethodCells

        ''' <summary>
        ''' Backing fields for the helper properties below; each stays Nothing until its property is
        ''' first read.
        ''' </summary>
        Private mTimeZone As Timezone.TimeZone
        Private mOutputPropagation As SampleMethodCellOutputPropagation
        Private mSpreadSheetMethodCell As SampleSpreadSheetMethodCell
        Private mValueList As MethodDefinition.MethodCellValueList

        ''' <summary>
        ''' Friend, so only code in this assembly creates the object, and it always passes the
        ''' session whose Context and User the methods below use.
        ''' </summary>
        Friend Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each helper is created on first use, bound to this object's Session, and reused after that.
        ''' </summary>
        Private ReadOnly Property TimeZone As Timezone.TimeZone
            Get
                If mTimeZone Is Nothing Then mTimeZone = New Timezone.TimeZone(Session)
                Return mTimeZone
            End Get
        End Property

        Private ReadOnly Property OutputPropagation As SampleMethodCellOutputPropagation
            Get
                If mOutputPropagation Is Nothing Then mOutputPropagation = New SampleMethodCellOutputPropagation(Session)
                Return mOutputPropagation
            End Get
        End Property

        Private ReadOnly Property SpreadSheetMethodCell As SampleSpreadSheetMethodCell
            Get
                If mSpreadSheetMethodCell Is Nothing Then mSpreadSheetMethodCell = New SampleSpreadSheetMethodCell(Session)
                Return mSpreadSheetMethodCell
            End Get
        End Property

        Private ReadOnly Property ValueList As MethodDefinition.MethodCellValueList
            Get
                If mValueList Is Nothing Then mValueList = New MethodDefinition.MethodCellValueList(Session)
                Return mValueList
            End Get
        End Property

#Region "Reading"

        ''' <summary>
        ''' A method's cells are keyed by sample, parameter group and node, parameter and node, and
        ''' method and node. Each argument is compared by its Value, so callers pass all seven
        ''' parts, and the query matches only the cells of that one method.
        ''' </summary>
        Private Function QueryCells(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As IQueryable(Of RndvScMeCell)
            Return Session.Context.RndvScMeCell.Where(Function(x) x.SC = aSampleId.Value AndAlso x.PG = aParameterGroupId.Value AndAlso x.PGNODE = aParameterGroupNode.Value AndAlso
                                                          x.PA = aParameterId.Value AndAlso x.PANODE = aParameterNode.Value AndAlso x.ME = aMethodId.Value AndAlso x.MENODE = aMethodNode.Value)
        End Function

        ''' <summary>
        ''' The rows are ordered by CELLNODE and loaded first, and the compiled mapper then runs
        ''' over them in memory. Because CreateMethodCells sets CELLNODE from the definition's SEQ,
        ''' the cells come back in definition order.
        ''' </summary>
        Public Function GetAll(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As IEnumerable(Of MethodCellHeaderDTO) Implements ISampleMethodCells.GetAll
            Return QueryCells(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode).
                OrderBy(Function(x) x.CELLNODE).ToList().Select(CustomMapper.RndvScMeCell_MeCellDtoCompiled).ToList()
        End Function

        ''' <summary>
        ''' Returns Nothing rather than throwing when the method has no cell with that CELL id.
        ''' </summary>
        Public Function GetMethodCell(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?, aCellId As Decimal?) As MethodCellHeaderDTO Implements ISampleMethodCells.GetMethodCell
            Dim lCell = QueryCells(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode).FirstOrDefault(Function(x) x.CELL = aCellId.Value)
            Return If(lCell Is Nothing, Nothing, CustomMapper.RndvScMeCell_MeCellDtoCompiled(lCell))
        End Function

        ''' <summary>
        ''' Unpacks the method DTO's key into the seven-part overload below.
        ''' </summary>
        Public Function CheckIfMethodCellsAreCreated(aMethod As MethodHeaderDTO) As Boolean Implements ISampleMethodCells.CheckIfMethodCellsAreCreated
            Return CheckIfMethodCellsAreCreated(aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.ID, aMethod.MethodNode)
        End Function

        ''' <summary>
        ''' Cells added in this session and not saved yet count too.
        ''' </summary>
        Friend Function CheckIfMethodCellsAreCreated(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As Boolean
            ' The Local check catches cells that CreateMethodCells added through AddFast earlier
            ' in the same session but that are not yet in the database. Without it, a second
            ' CreateMethodCells call before saving would add every cell twice. The database query
            ' covers cells saved earlier.
            Return Session.Context.RndvScMeCell.Local.Any(Function(x) x.SC = aSampleId AndAlso x.PG = aParameterGroupId AndAlso x.PGNODE = aParameterGroupNode AndAlso
                                                              x.PA = aParameterId AndAlso x.PANODE = aParameterNode AndAlso x.ME = aMethodId AndAlso x.MENODE = aMethodNode) OrElse
                QueryCells(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode).Any()
        End Function

        ''' <summary>
        ''' The value list of a cell of the method definition (RndvMtCell of method aMethodId at version
        ''' aCellVersion), filled as the definition's cells are: its fixed list or its lookup.
        ''' </summary>
        Public Function GetValueListForMethodCell(aMethodId As Decimal?, aCellId As Decimal?, aCellVersion As Decimal?) As ValueList(Of ValueListBaseDTO) Implements ISampleMethodCells.GetValueListForMethodCell
            ' The definition cell is found by method, version and cell id, in that argument order.
            ' An unknown cell gives an empty value list rather than an error.
            Dim lCell = Session.Context.RndvMtCell.FindFast(Session.Context, aMethodId, aCellVersion, aCellId)
            If lCell Is Nothing Then Return New ValueList(Of ValueListBaseDTO)
            Return ValueList.FillValueList(lCell, ValueList.GetValueListType(lCell.LOOK_UP_PTR_MTCELL), Nothing, lCell.FORMAT, True, False)
        End Function

#End Region

#Region "Creating and updating"

        ''' <summary>
        ''' One sample cell per cell of the method's definition (at the method's definition version),
        ''' with the definition's layout, type, formula, unit, format and default value; nothing is
        ''' created when the method already has cells.
        ''' </summary>
        Public Function CreateMethodCells(aMethod As MethodHeaderDTO) As IEnumerable(Of MethodCellHeaderDTO) Implements ISampleMethodCells.CreateMethodCells
            ' With cells already present, existing cells are returned unchanged, so repeated calls
            ' are idempotent for one method.
            If CheckIfMethodCellsAreCreated(aMethod) Then
                Return GetAll(aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.ID, aMethod.MethodNode)
            End If
            ' The stored method row is needed for its definition version, MT_VERSION, and for the
            ' key values and REANALYSIS copied onto each new cell.
            Dim lMethod = Session.Context.RndvScMe.FindFast(Session.Context, aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.ID, aMethod.MethodNode)
            If lMethod Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodNotFound"))
            End If
            Dim lResult As New List(Of MethodCellHeaderDTO)
            ' Only definition cells of the method's own version are used, ordered by SEQ. For
            ' example, definition cells with SEQ 10, 20 and 30 become sample cells with CELLNODE
            ' 10, 20 and 30.
            Dim lDefinitionCells = Session.Context.RndvMtCell.Where(Function(x) x.MT = aMethod.ID AndAlso x.VERSION = lMethod.MT_VERSION.Value).OrderBy(Function(x) x.SEQ).ToList()
            For Each lDefinitionCell In lDefinitionCells
                ' A missing REANALYSIS on the method and a missing default VALUE_F on the
                ' definition are both stored as 0.
                Dim lCell = New RndvScMeCell With {
                    .SC = lMethod.SC, .PG = lMethod.PG, .PGNODE = lMethod.PGNODE, .PA = lMethod.PA, .PANODE = lMethod.PANODE, .ME = lMethod.ME, .MENODE = lMethod.MENODE,
                    .REANALYSIS = If(lMethod.REANALYSIS, 0D), .CELL = lDefinitionCell.CELL, .CELLNODE = lDefinitionCell.SEQ,
                    .CELL_SHORT_DESC = lDefinitionCell.CELL_SHORT_DESC, .DSP_TITLE = lDefinitionCell.DSP_TITLE, .CELL_TP = lDefinitionCell.CELL_TP,
                    .POS_X = lDefinitionCell.POS_X, .POS_Y = lDefinitionCell.POS_Y, .ALIGN = lDefinitionCell.ALIGN, .WINSIZE_X = lDefinitionCell.WINSIZE_X, .WINSIZE_Y = lDefinitionCell.WINSIZE_Y,
                    .UNIT = lDefinitionCell.UNIT, .FORMAT = lDefinitionCell.FORMAT, .CALC_TP = lDefinitionCell.CALC_TP, .CALC_FORMULA = lDefinitionCell.CALC_FORMULA,
                    .VALID_CF = lDefinitionCell.VALID_CF, .MAX_X = lDefinitionCell.MAX_X, .MAX_Y = lDefinitionCell.MAX_Y, .MULTI_SELECT = lDefinitionCell.MULTI_SELECT,
                    .IS_PROTECTED = lDefinitionCell.IS_PROTECTED, .MANDATORY = lDefinitionCell.MANDATORY, .HIDDEN = lDefinitionCell.HIDDEN,
                    .VALUE_F = If(lDefinitionCell.VALUE_F, 0R), .VALUE_S = lDefinitionCell.VALUE_S}
                ' The cell is only added to the context here, and nothing in this method saves it.
                ' It is found through RndvScMeCell.Local until the context is saved.
                Session.Context.RndvScMeCell.AddFast(Session.Context, lCell)
                lResult.Add(CustomMapper.RndvScMeCell_MeCellDtoCompiled(lCell))
            Next
            Return lResult
        End Function

        ''' <summary>
        ''' Stores a cell's values; a completed method gets its execution end date (and start date,
        ''' when it has none) now.
        ''' </summary>
        Public Sub Update(aMethodCell As MethodCellHeaderDTO, aIsCompleted As Boolean) Implements ISampleMethodCells.Update
            ' The cell is looked up by the DTO's own seven-part key plus its CellId, so a DTO
            ' whose key does not match a stored cell fails below.
            Dim lCell = QueryCells(aMethodCell.SampleId, aMethodCell.ParameterGroup, aMethodCell.ParameterGroupNode, aMethodCell.Parameter, aMethodCell.ParameterNode, aMethodCell.Method, aMethodCell.MethodNode).
                FirstOrDefault(Function(x) x.CELL = aMethodCell.CellId.Value)
            If lCell Is Nothing Then
                Throw New BusinessException(GetTranslatedException("MethodCellNotFound"))
            End If
            ' Authorization is checked on a stub mapped from the incoming DTO, after the cell is
            ' known to exist and before any value is written. An unauthorized caller gets the
            ' authorizer's message as a BusinessException.
            Dim lStub = CustomMapper.Map(aMethodCell, New MethodCellStub)
            Dim lAuthorization = Session.Authorizer.GetMethodCellAuthorization(lStub)
            If Not lAuthorization.IsAuthorized Then
                Throw New BusinessException(lAuthorization.AuthorizationResultMessage)
            End If
            ' A missing float value or R value is stored as 0, while VALUE_S keeps Nothing. The
            ' changes stay on the tracked entities and are not saved here.
            lCell.VALUE_F = If(aMethodCell.ValueF, 0R)
            lCell.VALUE_S = aMethodCell.ValueS
            lCell.VALUE_R = If(aMethodCell.Value_R, 0R)
            ' Only a completed call stamps the method. The start date is set only when it is still
            ' empty, so the first completion keeps it, while the end date and executor are
            ' overwritten on each completed update.
            If aIsCompleted Then
                Dim lMethod = lCell.RndvScMe
                Dim lNow = TimeZone.ClientTimeZoneNow
                If Not lMethod.EXEC_START_DATE.HasValue Then lMethod.EXEC_START_DATE = lNow
                lMethod.EXEC_END_DATE = lNow
                lMethod.EXECUTOR = Session.User.UserId
            End If
        End Sub

        ''' <summary>
        ''' The documents linked to a cell (RndvScMeCellDc) become those of the new cell.
        ''' </summary>
        Public Sub UpdateMethodCellDocuments(aNewMethodCell As MethodCellHeaderDTO, aOldMethodCell As MethodCellHeaderDTO) Implements ISampleMethodCells.UpdateMethodCellDocuments
            ' A missing DTO or a missing document list counts as no documents. Passing no old cell
            ' therefore adds every new document, and passing no new documents removes every old
            ' one.
            Dim lNew = If(aNewMethodCell?.DocumentHeaders, New List(Of DocumentHeaderDTO))
            Dim lOld = If(aOldMethodCell?.DocumentHeaders, New List(Of DocumentHeaderDTO))
            Dim lCell = aNewMethodCell
            ' Documents are matched by ID. For example, with old IDs {1, 2} and new IDs {2, 3},
            ' the link to 1 is removed, the link to 3 is added, and the link to 2 is left as it
            ' is.
            For Each lRemoved In lOld.Where(Function(o) Not lNew.Any(Function(n) n.ID = o.ID))
                Dim lLink = Session.Context.RndvScMeCellDc.FindFast(Session.Context, lCell.SampleId, lCell.ParameterGroup, lCell.ParameterGroupNode, lCell.Parameter, lCell.ParameterNode, lCell.Method, lCell.MethodNode, lCell.CellId, lRemoved.ID)
                ' A link that is not stored is skipped instead of failing.
                If lLink IsNot Nothing Then Session.Context.RndvScMeCellDc.Remove(lLink)
            Next
            For Each lAdded In lNew.Where(Function(n) Not lOld.Any(Function(o) o.ID = n.ID))
                ' The new link takes its key from the new cell and records the document's version
                ' along with its ID.
                Session.Context.RndvScMeCellDc.AddFast(Session.Context, New RndvScMeCellDc With {
                    .SC = lCell.SampleId.Value, .PG = lCell.ParameterGroup.Value, .PGNODE = lCell.ParameterGroupNode.Value, .PA = lCell.Parameter.Value, .PANODE = lCell.ParameterNode.Value,
                    .ME = lCell.Method.Value, .MENODE = lCell.MethodNode.Value, .CELL = lCell.CellId.Value, .DC = lAdded.ID.Value, .DC_VERSION = lAdded.Version.Value})
            Next
        End Sub

        ''' <summary>
        ''' Non-spreadsheet cells, and keys with no stored cell, leave aMethodCell untouched.
        ''' Otherwise the loaded spreadsheet is written onto the DTO itself. The key comes from the
        ''' separate arguments, not from the DTO.
        ''' </summary>
        Public Sub TrySetSpreadSheet(aMethodCell As MethodCellHeaderDTO, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal, aCellId As Decimal) Implements ISampleMethodCells.TrySetSpreadSheet
            If aMethodCell.CellType <> CellType.SpreadSheet Then Return
            Dim lCell = QueryCells(aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode, aMethodId, aMethodNode).FirstOrDefault(Function(x) x.CELL = aCellId)
            If lCell Is Nothing Then Return
            aMethodCell.SpreadSheet = New MethodDefinition.MethodSheetEvaluator.SpreadSheetLoader(lCell.RndvScMe, Session).Load(aMethodCell)
        End Sub

#End Region

#Region "Inputs and outputs"

        ''' <summary>
        ''' Cells fed by a parameter (RndvScMeCellInput) take its current value.
        ''' </summary>
        Public Sub ManageInputCells(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) Implements ISampleMethodCells.ManageInputCells
            ' An unknown parameter leaves every input cell as it is.
            Dim lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aSampleId, aParameterGroupId, aParameterGroupNode, aParameterId, aParameterNode)
            If lParameter Is Nothing Then Return
            For Each lCell In InputCellsOf(aSampleId.Value, aParameterGroupId.Value, aParameterGroupNode.Value, aParameterId.Value, aParameterNode.Value)
                ' Every cell linked to this parameter receives the parameter's current values,
                ' with a missing float value stored as 0. Nothing is saved here.
                lCell.VALUE_F = If(lParameter.VALUE_F, 0R)
                lCell.VALUE_S = lParameter.VALUE_S
            Next
        End Sub

        ''' <summary>
        ''' A convenience overload that unpacks the stub's key into the public overload.
        ''' </summary>
        Friend Sub ManageInputCells(aParameter As ParameterStub)
            ManageInputCells(aParameter.SampleId, aParameter.ParameterGroup, aParameter.ParameterGroupNode, aParameter.Parameter, aParameter.ParameterNode)
        End Sub

        ''' <summary>
        ''' Cells fed by a parameter lose their value (after the parameter was reanalysed).
        ''' </summary>
        Friend Sub ClearWhereUsedAsInput(aParameter As ParameterStub)
            For Each lCell In InputCellsOf(aParameter.SampleId, aParameter.ParameterGroup.Value, aParameter.ParameterGroupNode.Value, aParameter.Parameter.Value, aParameter.ParameterNode.Value)
                ' The cleared state matches what a missing value becomes elsewhere in this class:
                ' 0 for VALUE_F and Nothing for VALUE_S.
                lCell.VALUE_F = 0R
                lCell.VALUE_S = Nothing
            Next
        End Sub

        ''' <summary>
        ''' Input links are matched on the same sample and on the feeding parameter's INPUT_ key.
        ''' Links whose cell navigation is empty are dropped, so callers only get real cells. The
        ''' list is materialized so callers can change the cells while looping.
        ''' </summary>
        Private Function InputCellsOf(aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal) As List(Of RndvScMeCell)
            Return Session.Context.RndvScMeCellInput.Where(Function(x) x.SC = aSampleId AndAlso x.INPUT_PG = aParameterGroupId AndAlso x.INPUT_PGNODE = aParameterGroupNode AndAlso
                                                               x.INPUT_PA = aParameterId AndAlso x.INPUT_PANODE = aParameterNode).
                Select(Function(x) x.RndvScMeCell).Where(Function(x) x IsNot Nothing).ToList()
        End Function

        ''' <summary>
        ''' Output handling is passed straight to the shared SampleMethodCellOutputPropagation
        ''' helper.
        ''' </summary>
        Friend Sub HandleMethodCellOutput(aMethodCell As MethodCellStub)
            OutputPropagation.HandleMethodCellOutput(aMethodCell)
        End Sub

        ''' <summary>
        ''' Whether every cell the method needs has a value, with the method read with its cells.
        ''' </summary>
        Friend Function CheckAllCellCompleted(aMethod As MethodHeaderDTO) As MethodCompleteResult
            ' A full DTO that already carries its cells is used as given. An empty but non-null
            ' cell list is also used as given and is not reloaded.
            Dim lMethod = TryCast(aMethod, MethodFullDTO)
            If lMethod Is Nothing OrElse lMethod.MethodCells Is Nothing Then
                ' Otherwise the method is reloaded from the context and its cells are read through
                ' GetAll, so the check sees stored cells in CELLNODE order.
                Dim lEntity = Session.Context.RndvScMe.FindFast(Session.Context, aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.ID, aMethod.MethodNode)
                lMethod = CustomMapper.Map(lEntity, New MethodFullDTO)
                lMethod.MethodCells = GetAll(aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.ID, aMethod.MethodNode).ToList()
            End If
            Return OutputPropagation.CheckAllCellCompleted(lMethod)
        End Function

#End Region

#Region "Evaluation and validation"

        ''' <summary>
        ''' A new evaluator is built on each call and given this object, so the evaluation can use
        ''' these cell operations within the same session.
        ''' </summary>
        Public Function EvaluateCalculationCell(aMethod As MethodFullDTO, aCalculationCellId As Decimal) As CellCalculationResult Implements ISampleMethodCells.EvaluateCalculationCell
            Return New MethodDefinition.MethodSheetEvaluator(Session, Me).EvaluateCalculations(aMethod, aCalculationCellId)
        End Function

        ''' <summary>
        ''' A mandatory cell needs a value; a cell with a value outside its method's plausibility
        ''' range is not valid either. The validated method is handed back with the result.
        ''' </summary>
        Public Function Validate(aMethodCellId As Decimal?, aTargetCf As String, aMethodFullDTO As MethodFullDTO) As IValidationResultDTO(Of MethodFullDTO) Implements ISampleMethodCells.Validate
            ' Single throws when the DTO holds no cell with this id, or more than one.
            Dim lCell = aMethodFullDTO.MethodCells.Single(Function(x) x.CellId = aMethodCellId)
            ' An empty string counts as no value, the same as Nothing. For example, a cell with
            ' ValueF Nothing and ValueS "" has no value.
            Dim lHasValue = lCell.ValueF.HasValue OrElse Not String.IsNullOrEmpty(lCell.ValueS)
            ' The result starts valid, and ValueAfterValidation is the cell's ValueF passed
            ' through unchanged. aTargetCf is not read here.
            Dim lResult As New ValidationResult(Of MethodFullDTO) With {.ValidatedInstance = aMethodFullDTO, .Valid = True, .ValueAfterValidation = lCell.ValueF}
            ' Only cells marked mandatory with YES are checked. Any other state passes even when
            ' the cell is empty.
            If lCell.IsMandatory = ThreeState.YES AndAlso Not lHasValue Then
                lResult.Valid = False
                lResult.ShowNotification = True
                ' The message names the cell through the translated "MandatoryCellEmpty" text, and
                ' ShowNotification asks the caller to display it.
                lResult.ValidationMessage = String.Format(GetTranslatedException("MandatoryCellEmpty"), lCell.Cell)
            End If
            Return lResult
        End Function

#End Region

    End Class

End Namespace
