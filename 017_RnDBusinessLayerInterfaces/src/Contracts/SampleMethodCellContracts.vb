' Lists the members of Sample.ISampleMethodCells in a Public MustInherit class whose bodies throw
' instead of working, so the interface's signatures are declared in one place. Cells are addressed
' by a chain of ids passed in a fixed order: sample, parameter group and node, parameter and node,
' method and node, then cell. Update throws NotImplementedException with no message, while the
' other throwing members raise NotSupportedException. SaveMethodCell has no Implements clause, so
' it belongs to this class only and is not reachable through an ISampleMethodCells reference.
Namespace Contracts

    ''' <summary>
    ''' Public, unlike the Friend contract classes for samples and request templates, so code
    ''' outside this assembly can see and derive from it.
    ''' </summary>
    Public MustInherit Class SampleMethodCellContracts
        Implements Sample.ISampleMethodCells

#Region "Method Cells"

        Public Function CreateMethodCells(aMethod As Model.MethodHeaderDTO) As IEnumerable(Of Model.MethodCellHeaderDTO) Implements Sample.ISampleMethodCells.CreateMethodCells
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function CheckIfMethodCellsAreCreated(aMethod As Model.MethodHeaderDTO) As Boolean Implements Sample.ISampleMethodCells.CheckIfMethodCellsAreCreated
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' The eight ids together key one cell; GetAll below takes the same chain without aCellId
        ''' and returns a sequence instead of a single cell.
        ''' </summary>
        Public Function GetMethodCell(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?, aCellId As Decimal?) As Model.MethodCellHeaderDTO Implements Sample.ISampleMethodCells.GetMethodCell
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes no sample or parameter ids, only method, cell and cell version.
        ''' </summary>
        Public Function GetValueListForMethodCell(aMethodId As Decimal?, aCellId As Decimal?, aCellVersion As Decimal?) As Model.ValueList(Of Model.ValueListBaseDTO) Implements Sample.ISampleMethodCells.GetValueListForMethodCell
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetAll(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?, aMethodId As Decimal?, aMethodNode As Decimal?) As IEnumerable(Of Model.MethodCellHeaderDTO) Implements Sample.ISampleMethodCells.GetAll
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub ManageInputCells(aSampleId As Decimal?, aParameterGroupId As Decimal?, aParameterGroupNode As Decimal?, aParameterId As Decimal?, aParameterNode As Decimal?) Implements Sample.ISampleMethodCells.ManageInputCells

        End Sub

        ''' <summary>
        ''' The Global. prefix makes RnD.Common resolve from the root namespace instead of relative
        ''' to the enclosing one.
        ''' </summary>
        Public Function Validate(aMethodCellId As Decimal?, aTargetCf As String, aMethodFullDTO As Model.MethodFullDTO) As Global.RnD.Common.Model.IValidationResultDTO(Of Model.MethodFullDTO) Implements Sample.ISampleMethodCells.Validate
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Sub Update(aMethodCell As Model.MethodCellHeaderDTO, aIsCompleted As Boolean) Implements Sample.ISampleMethodCells.Update
            Throw New NotImplementedException()
        End Sub

        Public Sub SaveMethodCell(aMethod As Model.MethodFullDTO)
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' aCalculationCell is a plain Decimal id, so it must be supplied; Nothing arrives as 0.
        ''' </summary>
        Public Function EvaluateCalculationCell(aMethod As Model.MethodFullDTO, aCalculationCell As Decimal) As Model.CellCalculationResult Implements Sample.ISampleMethodCells.EvaluateCalculationCell
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Takes the same id chain as GetMethodCell but as non-nullable Decimal, so Nothing passed
        ''' here arrives as 0.
        ''' </summary>
        Public Sub TrySetSpreadSheet(aMethodCell As Model.MethodCellHeaderDTO, aSampleId As Decimal, aParameterGroupId As Decimal, aParameterGroupNode As Decimal, aParameterId As Decimal, aParameterNode As Decimal, aMethodId As Decimal, aMethodNode As Decimal, aCellId As Decimal) Implements Sample.ISampleMethodCells.TrySetSpreadSheet
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

        ''' <summary>
        ''' Uses the new/old pair pattern of the other update members.
        ''' </summary>
        Public Sub UpdateMethodCellDocuments(aNewMethodCell As Model.MethodCellHeaderDTO, aOldMethodCellDto As Model.MethodCellHeaderDTO) Implements Sample.ISampleMethodCells.UpdateMethodCellDocuments
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub

#End Region

    End Class

End Namespace
