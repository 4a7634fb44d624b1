' Propagates a method cell's output value to a destination chosen by the output's save type: an
' equipment constant, a sample parameter result, a method result or a method property.
' OutputPropagation is the entry point. It translates special characters, fills in any missing
' destination node numbers and dispatches on SaveType. It then propagates the value list through
' one ValueListPropagationHandler, which it passes to the parameter and method-result branches.
' ParameterOutputPropagation either updates the best-matching existing parameter row, applying
' measurement-range limits, or creates a new one when CreateNew is "2".
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.CustomAttributes
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces
Imports System.Data.Entity

Namespace Sample
  Partial Public Class SampleMethodCellOutputPropagation
    Inherits BusinessObject


    ''' <summary>
    ''' Looks up the stored output by the cell's full eight-part key and returns Nothing when none
    ''' exists.
    ''' </summary>
    Private Function GetCellOutput(aMethodCell As MethodCellStub) As RndvScMeCellOutput
      Dim lCellOutput = Session.Context.RndvScMeCellOutput.FindFast(Session.Context, aMethodCell.SampleId, aMethodCell.ParameterGroup, aMethodCell.ParameterGroupNode, aMethodCell.Parameter, aMethodCell.ParameterNode, aMethodCell.Method, aMethodCell.MethodNode, aMethodCell.Cell)
      ' Only cells already tracked in the context are searched, so no query is issued;
      ' SingleOrDefault leaves the link empty when none is tracked and throws if several match.
      If lCellOutput IsNot Nothing AndAlso lCellOutput.RndvScMeCell Is Nothing Then
        lCellOutput.RndvScMeCell = Session.Context.RndvScMeCell.Local.Where(Function(lCell As RndvScMeCell) lCell.SC = lCellOutput.SC AndAlso lCell.PG = lCellOutput.PG AndAlso lCell.PGNODE = lCellOutput.PGNODE AndAlso lCell.PA = lCellOutput.PA AndAlso lCell.PANODE = lCellOutput.PANODE AndAlso lCell.ME = lCellOutput.ME AndAlso lCell.MENODE = lCellOutput.MENODE AndAlso lCell.CELL = lCellOutput.CELL).SingleOrDefault()
      End If
      Return lCellOutput
    End Function

    Private Sub OutputPropagation(lMethodCellOutputStub As MethodCellOutputStub, aMethodCell As MethodCellStub)
      ' The value is 0 for Equipment and Report cells and 1 for every other cell type, and it is
      ' passed to both the parameter-node and method-node lookups.
      Dim minusOne = CDec(0)

      TranslateSpecialCharacters(lMethodCellOutputStub)
      If lMethodCellOutputStub.CellType <> CellType.Equipment AndAlso lMethodCellOutputStub.CellType <> CellType.Report Then
        minusOne = 1
      End If
      ' Node lookups run only for nodes the stub leaves empty, so explicitly given nodes are kept;
      ' the group node is resolved before the parameter and method nodes.
      If Not lMethodCellOutputStub.SaveParameterGroupNode.HasValue Then
        GetParameterGroupNode(lMethodCellOutputStub)
      End If
      If Not lMethodCellOutputStub.SaveParameterNode.HasValue Then
        GetParameterNode(lMethodCellOutputStub, minusOne)
      End If
      If Not lMethodCellOutputStub.SaveMethodNode.HasValue Then
        GetMethodNode(lMethodCellOutputStub, minusOne)
      End If
      Dim vlHandler = New ValueListPropagationHandler(Session)
      ' The equipment branch does nothing without the equipment-management license, Undefined
      ' throws, and save types not listed here skip propagation.
      Select Case lMethodCellOutputStub.SaveType
        Case SaveType.Equipment
          If Session.Licenses.RnDSuiteEqMgt Then EquipmentOutputPropagation(aMethodCell, lMethodCellOutputStub)

        Case SaveType.SaveParameterResult
          ParameterOutputPropagation(aMethodCell, lMethodCellOutputStub, vlHandler)


        Case SaveType.SaveMethodResult
          MethodResultOutputPropagation(aMethodCell, lMethodCellOutputStub, vlHandler)

        Case SaveType.SaveMethodProperty
          MethodPropertyOutputPropagation(aMethodCell, lMethodCellOutputStub)

        Case SaveType.Undefined
          Throw New BusinessException(String.Format(GetTranslatedException("MethodTypeNotSupported"), lMethodCellOutputStub.SaveType, aMethodCell.CellShortDescription))
      End Select
      ' This runs after the dispatch for every save type that does not throw.
      vlHandler.PropagateValueList(ValueList, aMethodCell.ValueList)
    End Sub

    Private Sub EquipmentOutputPropagation(aMethodCell As MethodCellStub, lMethodCellOutputStub As MethodCellOutputStub)
      ' When no constant matches the equipment, version and save id, the method returns without
      ' saving or updating the output.
      Dim lEntity = Session.Context.RndvEqCt.FindFast(Session.Context, aMethodCell.Equipment, aMethodCell.EquipmentVersion, lMethodCellOutputStub.SaveId)

      If lEntity Is Nothing Then Exit Sub
      Dim lData As New EquipmentConstantDTO
      CustomMapper.Map(lEntity, lData)

      ' The override comes first, so TransformResult converts into the overridden unit and format.
      TryOverrideFormatAndUnit(lData, lMethodCellOutputStub.Format, lMethodCellOutputStub.Unit)
      Dim formattedValue = TransformResult(lMethodCellOutputStub, lMethodCellOutputStub.Unit, lMethodCellOutputStub.Format, lData.Unit, lData.Format)
      lData.ValueS = formattedValue.StringValue
      lData.ValueF = formattedValue.DecimalValue
      ' Value throws if the stub carries no sample id.
      lData.Sample = lMethodCellOutputStub.SampleId.Value
      lData.ParameterGroup = lMethodCellOutputStub.ParameterGroup
      lData.ParameterGroupNode = lMethodCellOutputStub.ParameterGroupNode
      lData.Parameter = lMethodCellOutputStub.Parameter
      lData.ParameterNode = lMethodCellOutputStub.ParameterNode
      lData.Method = lMethodCellOutputStub.Method
      lData.MethodNode = lMethodCellOutputStub.MethodNode
      lData.ManuallyEntered = NullableBool.True
      Constant.SaveConstantResult(lData)
      ' The output is updated only after the constant has been saved.
      UpdateSaveOutput(lMethodCellOutputStub)
    End Sub


    Private Sub ParameterOutputPropagation(aMethodCell As MethodCellStub, lMethodCellOutputStub As MethodCellOutputStub, lValueListHandler As ValueListPropagationHandler)
      Dim existingEntity As RndvScPa = Nothing

      ' Blank formats give ChrW(0); otherwise the lowercased first format character is passed to
      ' the value-list handler.
      Dim firstLetter As Char = If(String.IsNullOrWhiteSpace(aMethodCell.Format), ChrW(0), Char.ToLower(aMethodCell.Format(0)))

      Dim skipThisEntity As Boolean = False

      ' if PG and PG nodes matches and the parameter was not changed existing PA should be updated
      ' if not new PA is required to be created
      If lMethodCellOutputStub.SaveParameterGroup = aMethodCell.ParameterGroup _
        AndAlso lMethodCellOutputStub.SaveParameterGroupNode = aMethodCell.ParameterGroupNode Then
        skipThisEntity = True
      End If

      ' With the same group and group node, rows are ordered by distance from the cell's parameter
      ' node and then by node. For example, nodes 100, 200 and 300 with cell node 250 give 200
      ' first, winning the 50-distance tie over 300. Otherwise every distance is zero and rows
      ' simply ascend by node.
      Dim lPaList = Session.Context.RndvScPa.Where(Function(lPa As RndvScPa) ((lPa.SC = aMethodCell.SampleId AndAlso lPa.PG = lMethodCellOutputStub.SaveParameterGroup AndAlso lPa.PGNODE = lMethodCellOutputStub.SaveParameterGroupNode AndAlso lPa.PA = lMethodCellOutputStub.SaveParameter))) _
                                         .OrderBy(Function(lPa As RndvScPa) Math.Abs(lPa.PANODE - If(skipThisEntity, aMethodCell.ParameterNode.Value, lPa.PANODE))) _
                                         .ThenBy(Function(lPa As RndvScPa) lPa.PANODE)

      existingEntity = lPaList.FirstOrDefault()


      ' When the output targets the cell's own parameter and no new row is forced, an exact lookup
      ' on the cell's parameter node replaces the nearest pick and may yield Nothing.
      If lMethodCellOutputStub.CreateNew <> "2" AndAlso
         lMethodCellOutputStub.SaveParameterGroup = aMethodCell.ParameterGroup AndAlso
         lMethodCellOutputStub.SaveParameterGroupNode = aMethodCell.ParameterGroupNode AndAlso
         lMethodCellOutputStub.SaveParameter = aMethodCell.Parameter Then
        existingEntity = Session.Context.RndvScPa.FindFast(Session.Context, aMethodCell.SampleId, aMethodCell.ParameterGroup, aMethodCell.ParameterGroupNode, aMethodCell.Parameter, aMethodCell.ParameterNode)
      End If

      ' The handler is initialised before either branch, so both updating and creating can feed
      ' it.
      lValueListHandler.Init(GetType(RndvScPa), aMethodCell, firstLetter)

      If existingEntity IsNot Nothing Then
        ' update output
        Dim lMeasurementRangesBL As New MeasurementRanges.MeasurementRanges(Session)
        Dim lMrList = lMeasurementRangesBL.GetMeasurementRanges(aMethodCell)
        ' Conversion targets the existing row's unit and format; the output's overrides are
        ' applied afterwards to the mapped stub.
        Dim formattedValue = TransformResult(lMethodCellOutputStub, lMethodCellOutputStub.Unit, lMethodCellOutputStub.Format, existingEntity.UNIT, existingEntity.FORMAT)
        Dim lParameter = New ParameterStub
        CustomMapper.Map(existingEntity, lParameter)
        lParameter.ValueF = formattedValue.DecimalValue
        lParameter.ValueS = formattedValue.StringValue
        TryOverrideFormatAndUnit(lParameter, lMethodCellOutputStub.Format, lMethodCellOutputStub.Unit)
        ' Limits apply only when ranges exist and the cell holds a numeric value.
        If lMrList IsNot Nothing AndAlso aMethodCell.ValueF IsNot Nothing Then
          Dim lDilution = lMeasurementRangesBL.GetDilutionForCell(aMethodCell)
          ' A zero or missing dilution leaves the ranges unscaled.
          If lDilution IsNot Nothing AndAlso lDilution.VALUE_F.GetValueOrDefault <> 0 Then
            lMrList = lMeasurementRangesBL.ApplyDilutionOnMeasurementRanges(lDilution.VALUE_F, lMrList)
          End If
          Dim limit = lMeasurementRangesBL.DetectMeasurementLimit(CDec(aMethodCell.ValueF), lMrList)
          ' Only non-reliable results whose unit or format differs from the cell's get limit text.
          ' The limit value is converted, formatted to the parameter's format and then wrapped by
          ' GetStringValueForLimit.
          If (limit <> MeasurementLimit.ReliableResult) AndAlso (lParameter.Unit <> aMethodCell.Unit Or lParameter.Format <> aMethodCell.Format) Then
            Dim lvl = lMeasurementRangesBL.GetMeasurementLimit(CDec(aMethodCell.ValueF), lMrList)
            Dim lvlFormattedValue = TransformResult(lvl, lvl.ToString, lMethodCellOutputStub.Unit, lMethodCellOutputStub.Format, existingEntity.UNIT, existingEntity.FORMAT)
            Dim lvlStr = ValueFormatter.FormatResult(Nothing, lvlFormattedValue.StringValue, lParameter.Format).StringValue
            lParameter.ValueS = lMeasurementRangesBL.GetStringValueForLimit(lvlStr, limit)
            lParameter.ValueF = ValueFormatter.FormatResult(formattedValue.DecimalValue, Nothing, lParameter.Format).DecimalValue
            lMethodCellOutputStub.ValueF = aMethodCell.ValueF
          End If
        End If
        ' Rows without a start date get the client's current time before saving.
        If lParameter.ExecutionStartDate Is Nothing Then
          lParameter.ExecutionStartDate = TimeZone.ClientTimeZoneNow()
        End If
        Parameter.SaveParameterResult(lParameter)
        ' The handler's destination is set only after the result has been saved.
        lValueListHandler.SetDestinationEntity(existingEntity)
        lMethodCellOutputStub.SaveReanalysis = lParameter.Reanalysis
        UpdateSaveOutput(lMethodCellOutputStub)
      Else
        ' A zero save parameter leaves everything untouched, including the output record.
        If lMethodCellOutputStub.SaveParameter <> 0 Then
          ' should create new
          If lMethodCellOutputStub.CreateNew = "2" Then
            ' The handler listens only while the new parameter is saved. Finally unsubscribes it
            ' even on failure, so later saves do not trigger it.
            AddHandler Parameter.StubSaved, AddressOf lValueListHandler.Handler
            Try
              Dim lPrVers = InternalSearchPrVersion(lMethodCellOutputStub)
              InitandSaveParameter(lMethodCellOutputStub, lPrVers, True)
            Finally
              RemoveHandler Parameter.StubSaved, AddressOf lValueListHandler.Handler
            End Try
          End If

          ' CreateNew is reset even when it was not "2" and nothing was created.
          lMethodCellOutputStub.CreateNew = "0"
          UpdateSaveOutput(lMethodCellOutputStub)
        End If
      End If

    End Sub

  End Class

End Namespace
