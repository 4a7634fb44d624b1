' Evaluates formulation calculations, saves formulation materials for a request and fills in
' specification status text. Evaluation walks a material tree, building one evaluator per material
' plus its calculated cells, then hands them all to a sheet evaluator, so every cell can resolve
' variables by Id. Saving matches incoming DTOs to stored material entities by unique id, updates
' or adds them, and removes any stored material left unmatched, along with its tracked child rows.
' The status list is loaded once and cached in mStatusesList for later calls.
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.FWB.Formulation
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.IMPEX
Imports RnD.BusinessLayer.Interfaces.Belmebex.Specifications
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.FormulaEvaluator.NCalc
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.FormulaWorkbench.EF.Factory

Namespace Formulation
Partial Public Class FormulationMaterials
  Inherits FWBBusinessObject
  Implements IFormulationMaterials

#Region "Maintenance - GET"

  Public Sub SetSpecificationStatus(aHasSpecificationInfo As IHasSpecificationInfo) Implements IFormulationMaterials.SetSpecificationStatus

    ' The status table is read only on the first call and reused afterwards, so changes to it made
    ' during the object's lifetime are not seen.
    If mStatusesList Is Nothing Then
      mStatusesList = (From lSs In Session.Context.RndvSs Select lSs).ToList()
    End If

    Dim lSpecification = Session.Context.RndvSp.FindFast(Session.Context, aHasSpecificationInfo.Specification, aHasSpecificationInfo.SpecificationVersion)

    If lSpecification IsNot Nothing AndAlso mStatusesList IsNot Nothing Then
      If lSpecification.SS IsNot Nothing Then
        ' A status value of 1000000 is skipped, leaving the status text and color unset.
        If lSpecification.SS <> 1000000 Then
          ' First() throws if the cached list has no entry whose SS_DESC equals the
          ' specification's value.
          Dim lStatus As RndvSs = (From lSS In mStatusesList Where lSS.SS_DESC = lSpecification.SS).First()
          ' The text takes the form "description (code)", with the code taken from SS_DESC.
          aHasSpecificationInfo.SpecificationStatus = lStatus.DESCRIPTION & " (" & lStatus.SS_DESC.ToString() & ")"
          aHasSpecificationInfo.SpecificationStatusColor = lStatus.SS_STYLE1
        End If
      End If
    End If
  End Sub

#End Region

#Region "Request Evaluate - Save"

  ''' <summary>
  ''' Builds evaluators depth-first; a material with no MaterialValue is skipped together with its
  ''' whole subtree.
  ''' </summary>
  Private Sub AttacheEvaluators(aMaterial As FormulationMaterialDTO,
                                aVariableCells As List(Of IVariableCell),
                                aCalculatedCells As List(Of ICalculatedCell),
                                aFormulationBomHeader As FormulationBomHeaderDTO,
                                Optional aCalcParamEvaluators As Dictionary(Of Decimal,
                                                                              Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator)) = Nothing)

    If aMaterial Is Nothing OrElse String.IsNullOrEmpty(aMaterial.MaterialValue) Then
      Exit Sub
    End If

    'create evaluator for current material
    If aCalcParamEvaluators Is Nothing Then
      ' The dictionary is created once at the top call and passed down the recursion, so every
      ' evaluator in the tree shares it.
      aCalcParamEvaluators = New Dictionary(Of Decimal, Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator))()
    End If

    Dim lMaterialEvaluator = New FormulationMaterialEvaluator(aMaterial, aFormulationBomHeader, aCalcParamEvaluators)

    'get calculated cells for current material
    Dim lCalculatedCells = lMaterialEvaluator.GetCalculatedCellsForMaterial()

    ' Children are processed before the parent is added, so descendants' cells come before their
    ' ancestor's cells in both lists.
    For Each lChildMaterial In aMaterial.Children
      AttacheEvaluators(lChildMaterial, aVariableCells, aCalculatedCells, aFormulationBomHeader, aCalcParamEvaluators)
    Next

    ' Calculated cells go into both lists so that other formulas can refer to them as variables.
    aVariableCells.Add(lMaterialEvaluator)
    aVariableCells.AddRange(lCalculatedCells)

    aCalculatedCells.AddRange(lCalculatedCells)
  End Sub

  Private Sub EvaluateCalculations(aMaterial As FormulationMaterialDTO, aRequest As RequestFullDTO)

    Dim lCalculatedCells = New List(Of ICalculatedCell)
    Dim lVariableCells = New List(Of IVariableCell)

    'create evaluator for the aMaterial and all his children
    AttacheEvaluators(aMaterial, lVariableCells, lCalculatedCells, aRequest.FormulaWorkbench.FormulationBomHeader)

    Dim lFormulaWorkbenchCustomFunctionResolver As New FormulaWorkbenchCustomFunctionResolver(Session, aRequest)
    Dim lVariableReplacer = New VariableReplacer(Nothing)

    ' ToDictionary throws if two cells share an Id, so Ids must be unique across the whole
    ' material tree.
    Dim lVariableResolver = New VariableResolver(New VariableEvaluatorStore(lVariableCells.ToDictionary(Of String, IVariableEvaluator)(Function(x) x.Id, Function(x) x)))

    'Create calculation sheet
    Dim lSheet = New FormulaWorkbenchSheet(lCalculatedCells, lVariableReplacer, lVariableResolver, lFormulaWorkbenchCustomFunctionResolver)

    ' The factory supplies the evaluator that runs the sheet, which also evaluates the calculated
    ' cells collected above.
    Dim lCalcEngine = New ConcreteFormulaEvaluatorFactory()
    Dim lSheetEvaluator = lCalcEngine.GetSheetEvaluator(lSheet)

    'Evaluate Calculations
    lSheetEvaluator.Evaluate(lSheet.GetCalculatedCells)
  End Sub

  Private Shared Function GetChildMaterials(aParentMaterial As FormulationMaterialDTO, aAllMaterials As List(Of FormulationMaterialDTO)) As IEnumerable(Of FormulationMaterialDTO)
    ' Returns only direct children of the parent, ordered by Order; deeper descendants are not
    ' included.
    Return aAllMaterials.Where(Function(x) x.ParentUniqueId = aParentMaterial.MaterialUniqueID).OrderBy(Function(mat) mat.Order)
  End Function

  ''' <summary>
  ''' A null list leaves the database untouched, but an empty list causes every stored material of
  ''' the request to be removed.
  ''' </summary>
  Private Sub SaveOrUpdate(aRequestId As Decimal, aNewMaterials As List(Of FormulationMaterialDTO))
    If aNewMaterials IsNot Nothing Then
      Dim lRequestDb = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

      Dim lDbMaterials = (From lMat In Session.Context.RndvFmMat.Include(Function(aMat) aMat.RndvFmPs).
                                         Include(Function(aMat) aMat.RndvFmCPs).
                                         Include(Function(aMat) aMat.RndvFmMatPrice).
                                         Include(Function(aMat) aMat.RndvFmComp).
                                         Include(Function(aMat) aMat.RndvFmRolledupComp).
                                         Include(Function(aMat) aMat.RndvFmMatAu)
                          Where lMat.RQ = aRequestId).ToList()

      ' Picks up material entities for the request that are tracked by the context but were not
      ' returned by the query, for example ones added earlier in the same session. This keeps them
      ' from being added a second time.
      Dim lLocalDbMaterials As List(Of RndvFmMat) = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmMat)()
                                                    Where lEntry.Entity.RQ = aRequestId AndAlso Not lDbMaterials.Contains(lEntry.Entity)
                                                    Select lEntry.Entity).ToList()
      If lLocalDbMaterials IsNot Nothing AndAlso lLocalDbMaterials.Any() Then
        lDbMaterials.AddRange(lLocalDbMaterials)
      End If

      For Each lMaterial In aNewMaterials
        'check if current material is linked to a database material
        If Not String.IsNullOrEmpty(lMaterial.MaterialValue) AndAlso lMaterial.MaterialUniqueID <> 0 Then

          Dim lDbMaterial = lDbMaterials.Where(Function(rfmMat) rfmMat.RQ = aRequestId AndAlso rfmMat.UNIQUE_ID = lMaterial.MaterialUniqueID).FirstOrDefault
          If lDbMaterial IsNot Nothing Then
            UpdateMaterial(lDbMaterial, lMaterial)
            ' Matched entities are taken out of the list, so whatever remains after the loop is
            ' what no DTO refers to.
            lDbMaterials.Remove(lDbMaterial)
          Else
            SaveMaterial(lMaterial)
          End If
        End If
      Next

      'delete materials removed from formulation tree
      Dim lMaterialsToDelete = (From lDbMat In lDbMaterials Where lDbMat.WHAT Is Nothing OrElse Not lDbMat.WHAT.Equals(What.MaterialAddedWithBomImport.GetDescription())).ToList
      For Each lMat In lMaterialsToDelete
        lMat.WHAT = What.MaterialAddedWithBomImport.GetDescription()
      Next

      ' Each unmatched material is detached from the request and the context, and its dependent
      ' rows are removed as well.
      For Each lDbMat In lDbMaterials
        RemoveAllChildEntities(lDbMat)

        lRequestDb.RndvFmMat.Remove(lDbMat)

        Session.Context.RndvFmMat.Remove(lDbMat)

        Dim lMatUid = lDbMat.UNIQUE_ID

        ' Child rows are also looked up among tracked entries by material id, which reaches rows
        ' that are tracked but not attached through the navigation collections.
        Dim lDbUomEntries = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmPs)() Where lEntry.Entity.MAT = lMatUid Select lEntry.Entity).ToList
        Dim lDbCpsEntries = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmCPs)() Where lEntry.Entity.MAT = lMatUid Select lEntry.Entity).ToList
        Dim lDbMatPriceEntries = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmMatPrice)() Where lEntry.Entity.MAT_UNIQUE_ID = lMatUid Select lEntry.Entity).ToList
        Dim lDbMatAuditEntries = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmMatAu)() Where lEntry.Entity.MAT = lMatUid Select lEntry.Entity).ToList
        Dim lDbComposites = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmComp)() Where lEntry.Entity.MAT = lMatUid Select lEntry.Entity).ToList
        Dim lDbRolledupComposites = (From lEntry In Session.Context.ChangeTracker.Entries(Of RndvFmRolledupComp)() Where lEntry.Entity.MAT = lMatUid Select lEntry.Entity).ToList

        Session.Context.RndvFmPs.RemoveRange(lDbUomEntries)
        Session.Context.RndvFmCPs.RemoveRange(lDbCpsEntries)
        Session.Context.RndvFmMatPrice.RemoveRange(lDbMatPriceEntries)
        Session.Context.RndvFmMatAu.RemoveRange(lDbMatAuditEntries)
        Session.Context.RndvFmComp.RemoveRange(lDbComposites)
        Session.Context.RndvFmRolledupComp.RemoveRange(lDbRolledupComposites)

      Next
    End If
  End Sub

#End Region
End Class
End Namespace
