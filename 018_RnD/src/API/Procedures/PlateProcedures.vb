' Gives API callers access to plates, plate types and plate wells, and translates API objects into
' business-layer DTOs for the plate factory and assignment procedures. Plate lookups by ID or by
' short description go through the session cache (GetOrAddPlateFullDTO), and CreatePlate registers
' each new plate in that same cache. Lookups by short description or ID first search entities
' already tracked by the EF context (Local) and query the database only on a miss. Well arguments
' are copied into PlateTypeWellDTO by GetPlateTypeWellDTO before they reach the assignment
' procedures.
Imports System.Collections.Generic
Imports RnD.API.Procedures
Imports RnD.API.Interfaces.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Linq
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF
Imports RnD.Utilities


Namespace API.Procedures
    Friend Class PlateProcedures : Inherits Procedure : Implements IPlateProcedures
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub


        ''' <summary>
        ''' aPlateId.Value throws InvalidOperationException when no ID is supplied; otherwise the
        ''' DTO comes from the session cache.
        ''' </summary>
        Public Function GetPlate(aPlateId As Decimal?) As IPlate Implements IPlateProcedures.GetPlate
            Dim lDTO = GetPlateInternal(aPlateId.Value)
            Return New Plate(lDTO, API)
        End Function

        ''' <summary>
        ''' With aReturnNothing False a missing plate raises BusinessException inside
        ''' GetPlateInternal, so lDTO can be Nothing only when aReturnNothing is True.
        ''' </summary>
        Public Function GetPlate(aPlateShortDescription As String, Optional aReturnNothing As Boolean = False) As IPlate Implements IPlateProcedures.GetPlate
            Dim lDTO = GetPlateInternal(aPlateShortDescription, aReturnNothing)

            If lDTO Is Nothing AndAlso aReturnNothing Then
                Return Nothing
            End If

            Return New Plate(lDTO, API)
        End Function

        ''' <summary>
        ''' Unlike GetPlate, this checks for a missing ID itself and raises BusinessException
        ''' instead of InvalidOperationException.
        ''' </summary>
        Public Function GetPlateHeader(aPlateId As Decimal?) As IPlateHeader Implements IPlateProcedures.GetPlateHeader
            Return GetPlateHeaderInternal(aPlateId)
        End Function

        <Obsolete("This function is obsolete and will be removed in the next major version. Use GetPlatesActive instead",False)>
        Public Function GetActivePlates() As List(Of Decimal) Implements IPlateProcedures.GetActivePlates
            Dim lDTOS = BusinessObjectFactory.Plates.GetActivePlates()
            Return lDTOS.ToList()
        End Function

        Public Function GetPlatesActive() As List(Of IPlate) Implements IPlateProcedures.GetPlatesActive
            Dim lDTOS = BusinessObjectFactory.Plates.GetPlatesActive()
            ' WrapperConverter turns each DTO into an API wrapper bound to this API instance; the
            ' final ToList materialises the result for the List return type.
            Return WrapperConverter.GetPlates(lDTOS.ToList, Me.API).ToList()
        End Function

        Public Function GetPlateTypes() As List(Of IPlateType) Implements IPlateProcedures.GetPlateTypes
            Dim lDTOS = BusinessObjectFactory.PlateTypes.GetAllPlateType()
            Return WrapperConverter.GetPlateTypes(lDTOS.ToList, Me.API).ToList()
        End Function

        Public Function GetActivePlateTypes() As List(Of IPlateType) Implements IPlateProcedures.GetActivePlateTypes
            Dim DTOS = BusinessObjectFactory.PlateTypes.GetActivePlateType()
            Return WrapperConverter.GetPlateTypes(DTOS.ToList, Me.API).ToList()
        End Function

        Public Function CreatePlate(aShortDescription As String) As IPlate _
            Implements IPlateProcedures.CreatePlate
            ' The search covers the plate-type view, so the short description names a plate type,
            ' not a plate. Only active rows match, and SingleOrDefault throws if more than one
            ' active type shares the description.
            Dim lRndvPlt = BusinessObjectFactory.GenericFactorySession.Context. _
                               RndvPlt.Where(
                                   Function(lRndvWt) lRndvWt.SHORT_DESC = aShortDescription AndAlso lRndvWt.ACTIVE = NullableBool.True).
                               SingleOrDefault()
            If lRndvPlt Is Nothing Then
                Throw New BusinessException("Plate Type with ShortDescription: '" & aShortDescription & "' was not found!")
            End If

            ' The type's ID and version from the matching row select the overload below that
            ' actually creates the plate.
            Return CreatePlate(lRndvPlt.PT, lRndvPlt.VERSION)
        End Function

        Public Sub ChangeStatus(aPlate As IPlate, aStatusId As Decimal) Implements IPlateProcedures.ChangeStatus
            ' DirectCast requires the concrete Plate wrapper; the status modifier works on its
            ' InternalDTO, not on the interface.
            Dim lPlate = DirectCast(aPlate, Plate)
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId, lPlate.InternalDTO)
        End Sub

        Public Function CreatePlate(aPlateTypeId As Decimal?, aPlateTypeVersion As Decimal?) As IPlate _
            Implements IPlateProcedures.CreatePlate
            ' The three trailing arguments are always passed as Nothing from the API.
            Dim lResultDTO = BusinessObjectFactory.Plate.CreatePlate(aPlateTypeId, aPlateTypeVersion, Nothing, Nothing, Nothing)

            Dim lSession = DirectCast(BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession)
            ' The new DTO is stored in the session cache under its ID, the same key
            ' GetPlateInternal reads, so later lookups of this plate can be served from the cache.
            lSession.Cache.GetOrAddPlateFullDTO(lResultDTO.ID.Value, BusinessObjectFactory, lResultDTO)

            Return New Plate(lResultDTO, Me.API)
        End Function


        Public Sub AssignSampleToPlate(aPlateId As Decimal,
                                       aPlateWell As IPlateTypeWell,
                                       aSampleId As Decimal) Implements IPlateProcedures.AssignSampleToPlate
            ' The API well is converted to a DTO first because the assignment procedures take
            ' PlateTypeWellDTO, not IPlateTypeWell.
            Dim lPlateWellType = GetPlateTypeWellDTO(aPlateWell)
            BusinessObjectFactory.PlateAssignProcedures.AssignSampleToPlate(aPlateId, lPlateWellType, aSampleId)
        End Sub

        Public Sub AssignSingleSample(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aSampleId As Decimal) _
            Implements IPlateProcedures.AssignSingleSample
            Dim lPlateWellType = GetPlateTypeWellDTO(aPlateWell)
            BusinessObjectFactory.PlateAssignProcedures.AssignSingleSample(aPlateId, lPlateWellType, aSampleId)
        End Sub

        Public Sub AssignRequestToPlate(aPlateId As Decimal, aRequestID As Decimal) _
            Implements IPlateProcedures.AssignRequestToPlate
            BusinessObjectFactory.PlateAssignProcedures.AssignRequestToPlate(aPlateId, aRequestID)
        End Sub

        Public Sub AssignSampleMethodCells(aPlateId As Decimal, aPlateWell As IPlateTypeWell, aMethod As IMethod) _
            Implements IPlateProcedures.AssignSampleMethodCells
            Dim lPlateWellType = GetPlateTypeWellDTO(aPlateWell)
            ' The method DTO is looked up from all seven key parts of the API method (sample,
            ' parameter group, parameter and method, each with its node).
            Dim lMethod = BusinessObjectFactory.SampleParameterMethods.GetMethod(aMethod.Sample, aMethod.ParameterGroup,
                                                                                 aMethod.ParameterGroupNode,
                                                                                 aMethod.Parameter, aMethod.ParameterNode,
                                                                                 aMethod.Method, aMethod.MethodNode)
            BusinessObjectFactory.PlateAssignProcedures.AssignSampleMethodCells(aPlateId, lPlateWellType, lMethod)
        End Sub


        Public Sub RemoveSample(aPlateId As Decimal, aRowNr As Decimal, aColNr As Decimal) _
            Implements IPlateProcedures.RemoveSample
            BusinessObjectFactory.Plate.RemoveSample(aPlateId, aRowNr, aColNr)
        End Sub

        Public Sub RemoveMethodCellsFromPlate(aPlateId As Decimal, aSampleId As Decimal, aRowNr As Decimal,
                                              aColumnNr As Decimal) Implements IPlateProcedures.RemoveMethodCellsFromPlate
            BusinessObjectFactory.Plate.RemoveMethodCellsFromPlate(aPlateId, aSampleId, aRowNr, aColumnNr)
        End Sub

        Public Function GetPlateTypeWell(aPlateTypeId As Decimal, aPlateTypeVersion As Decimal, aRowNr As Decimal,
                                         aColumnNr As Decimal) As IPlateTypeWell _
            Implements IPlateProcedures.GetPlateTypeWell
            ' The well DTO from the factory is wrapped for the API; wells are identified by plate
            ' type ID and version plus row and column number.
            Return New PlateTypeWell(BusinessObjectFactory.Plate.GetPlateTypeWell(aPlateTypeId, aPlateTypeVersion, aRowNr,
                                                                                  aColumnNr), API)
        End Function


#Region "Helper Functions"

        ''' <summary>
        ''' Delegates entirely to the session cache, which either returns the cached plate DTO or
        ''' builds it through BusinessObjectFactory and stores it.
        ''' </summary>
        Private Function GetPlateInternal(aPlateId As Decimal) As PlateFullDTO

            Dim lSession = DirectCast(BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession)


            Dim lPlateDTO = lSession.Cache.GetOrAddPlateFullDTO(aPlateId, BusinessObjectFactory)

            Return lPlateDTO

        End Function

        Private Function GetPlateInternal(aPlateShortDescription As String,
                                                     Optional aReturnNothing As Boolean = False) As PlateFullDTO

            ' Searching Local first uses entities the context already tracks, including ones added
            ' but not yet saved, without a database round trip.
            Dim lRndvPl = BusinessObjectFactory.GenericFactorySession.Context.RndvPl.Local _
                        .SingleOrDefault(Function(ix) ix.PL_VALUE = aPlateShortDescription)

            If lRndvPl Is Nothing Then
                ' Only on a local miss is the database queried; SingleOrDefault throws if several
                ' plates share the same PL_VALUE.
                lRndvPl = BusinessObjectFactory.GenericFactorySession.Context.RndvPl _
                        .SingleOrDefault(Function(ix) ix.PL_VALUE = aPlateShortDescription)

            End If

            If lRndvPl Is Nothing Then
                ' aReturnNothing lets callers test for a plate's existence without catching
                ' BusinessException.
                If aReturnNothing Then
                    Return Nothing
                Else
                    Throw New BusinessException("Plate with ShortDescription: '" & aPlateShortDescription &
                                                "' was not found!")
                End If

            End If

            Dim lSession = DirectCast(BusinessObjectFactory.GenericFactorySession, IBusinessLayerSession)

            ' Once the row is found, only its PL key is used; the full DTO comes from the session
            ' cache like an ID lookup.
            Dim lPlate = lSession.Cache.GetOrAddPlateFullDTO(lRndvPl.PL, BusinessObjectFactory)

            Return lPlate

        End Function

        ''' <summary>
        ''' Returns only the row and column counts, built through the factory's plain header query
        ''' rather than the full cached plate DTO.
        ''' </summary>
        Private Function GetPlateHeaderInternal(aPlateId As Decimal?) As IPlateHeader
            If Not aPlateId.HasValue Then
                Throw New BusinessException("aPlateId argument was not provided!")

            End If

            ' Same two-step lookup as by short description: tracked entities first, then the
            ' database.
            Dim lRndvPl = BusinessObjectFactory.GenericFactorySession.Context. _
                    RndvPl.Local _
                    .SingleOrDefault(Function(ix) ix.PL = aPlateId.Value)

            If lRndvPl Is Nothing Then
                lRndvPl = BusinessObjectFactory.GenericFactorySession.Context. _
                    RndvPl.SingleOrDefault(Function(ix) ix.PL = aPlateId.Value)

            End If

            If lRndvPl Is Nothing Then
                Throw New BusinessException("Plate with ID: '" & aPlateId.ToString() & "' was not found!")
            End If

            Dim lHeader = BusinessObjectFactory.Plate.GetPlateHeadersPlain(lRndvPl.PL)

            ' Only Rows and Columns are copied into the new header; any other data from
            ' GetPlateHeadersPlain is dropped.
            Return New PlateHeader With {.Rows = lHeader.Rows, .Columns = lHeader.Columns}
        End Function

        ''' <summary>
        ''' Copies all twelve well properties one-to-one, so the DTO describes the same well (plate
        ''' type and version, row and column, method and sample type) as the API object; a Nothing
        ''' argument raises NullReferenceException.
        ''' </summary>
        Public Function GetPlateTypeWellDTO(aPlateWell As IPlateTypeWell) As PlateTypeWellDTO
            Dim lPlateWellType As New PlateTypeWellDTO With
                    {
                        .ColumnNumber = aPlateWell.ColumnNumber,
                        .FixedPosition = aPlateWell.FixedPosition,
                        .Identification = aPlateWell.Identification,
                        .MethodDefinitionId = aPlateWell.MethodDefinitionId,
                        .MethodDefinitionVersion = aPlateWell.MethodDefinitionVersion,
                        .MethodSequence = aPlateWell.MethodSequence,
                        .PlateTypeId = aPlateWell.PlateTypeId,
                        .PlateTypeVersion = aPlateWell.PlateTypeVersion,
                        .RowNumber = aPlateWell.RowNumber,
                        .SampleTypeId = aPlateWell.SampleTypeId,
                        .SampleTypeVersion = aPlateWell.SampleTypeVersion,
                        .WellType = aPlateWell.WellType
                    }
            Return lPlateWellType
        End Function

#End Region
    End Class
End Namespace
