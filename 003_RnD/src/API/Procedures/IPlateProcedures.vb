' Declares plate operations. Plates are looked up by id or short description, plates and plate
' types are listed, and plates are created from a short description or a plate type id and
' version. Samples, requests and method cells are placed into plate wells and removed again, and a
' plate's status can be changed.
Imports RnD.Model

Namespace API.Procedures
    Public Interface IPlateProcedures
        Function GetPlate(aPlateId As Decimal?) As IPlate
        Function GetPlate(aPlateShortDescription As String, Optional aReturnNothing As Boolean = False) As IPlate

        ''' <summary>
        ''' Obsolete with False makes calls compile with a warning rather than an error;
        ''' GetPlatesActive returns plate objects instead of Decimal ids.
        ''' </summary>
        <Obsolete("This function is obsolete and  will be removed in the next major version. Use GetPlatesActive instead", False)>
        Function GetActivePlates() As List(Of Decimal)
        Function GetPlatesActive() As List(Of IPlate)

        Function GetPlateTypes() As List(Of IPlateType)
        Function GetPlateHeader(aPlateId As Decimal?) As IPlateHeader
        Function GetActivePlateTypes() As List(Of IPlateType)

        Function CreatePlate(aShortDescription As String) As IPlate
        Function CreatePlate(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IPlate
        ''' <summary>
        ''' Wells are passed as IPlateTypeWell, which GetPlateTypeWell resolves from a plate type
        ''' id, version, row and column.
        ''' </summary>
        Sub AssignSampleToPlate(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal)
        Sub AssignSingleSample(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal)
        Sub AssignSampleMethodCells(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aMethod As IMethod)
        Sub AssignRequestToPlate(aPlateId As Decimal, aRequestId As Decimal)
        ''' <summary>
        ''' The removal methods address a well by row and column numbers rather than by an
        ''' IPlateTypeWell.
        ''' </summary>
        Sub RemoveSample(aPlateId As Decimal, aRowNr As Decimal, aColNr As Decimal)
        Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal, aColumnNr As Decimal)
        Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal, aColumnNr As Decimal) As IPlateTypeWell
        Sub ChangeStatus(aPlate As IPlate, aStatusId As Decimal)
    End Interface
End Namespace
