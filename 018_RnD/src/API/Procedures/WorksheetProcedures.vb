' Exposes the worksheet operations of the API by turning API wrappers and identifiers into calls
' on the business object factory, then wrapping the returned DTOs back into API objects. A
' worksheet is found either by numeric ID or by its WS_VALUE short description. Both paths end in
' the session cache's GetOrAddWorksheetFullDTO, and creation passes the new DTO to that same call.
' Methods are turned into MethodKeys before being handed to the business layer. AssignSample
' stores the assignment and then also appends the sample to the worksheet DTO that the wrapper
' holds, so the in-memory object matches what was stored.
Imports System.Linq.Dynamic

Imports RnD.API.Logic.Procedures
Imports RnD.BusinessLayer.EF
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Customizations.Interfaces
Imports RnD.ExtensionMethods
Imports RnD.Model
Imports RnD.Utilities

Namespace API.Procedures

    ''' <summary>
    ''' A thin adapter with no state of its own beyond what Procedure provides: the factory session
    ''' and the API reference that is passed to every wrapper it creates.
    ''' </summary>
    Friend Class WorksheetProcedures
        Inherits Procedure
        Implements IWorksheetProcedures

        Public Sub New(aBusinessFactorySession As BusinessLayer.EF.Factory.BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

#Region "Worksheet management"

        ''' <summary>
        ''' Reads aWorksheetId.Value directly, so a Nothing ID raises InvalidOperationException
        ''' before any lookup happens.
        ''' </summary>
        Public Function GetWorksheet(aWorksheetId As Decimal?) As IWorksheet Implements IWorksheetProcedures.GetWorksheet
            Return New Worksheet(GetWorksheetInternal(aWorksheetId.Value), Me.API)
        End Function

        Public Function GetWorksheet(aWorksheetShortDescription As String) As IWorksheet Implements IWorksheetProcedures.GetWorksheet
            Return New Worksheet(GetWorksheetInternal(aWorksheetShortDescription), Me.API)
        End Function

        Public Function CreateWorkSheet(aShortDescription As String,
                                        Optional aCreationType As WsCreateSc = WsCreateSc.NormalCreation) As IWorksheet Implements IWorksheetProcedures.CreateWorkSheet

            ' Only active worksheet types are matched. SingleOrDefault returns Nothing when none
            ' match, which leads to the BusinessException below, and throws when two active types
            ' share the short description.
            Dim lValue = (From lRndvWt In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWt
                          Where lRndvWt.SHORT_DESC = aShortDescription AndAlso lRndvWt.ACTIVE = NullableBool.True).SingleOrDefault

            If lValue Is Nothing Then
                Throw New BusinessException(String.Format("WorkSheet Type with ShortDescription: '{0}' was not found!", aShortDescription))
            End If

            ' Resolves the name to the type ID and version of the single active match, then runs
            ' the ID-based overload.
            Return CreateWorkSheet(lValue.WT, lValue.VERSION, aCreationType)

        End Function

        Public Function CreateWorkSheet(ByVal aWorksheetTypeId As Decimal?, ByVal aWorksheetTypeVersion As Decimal?,
                                        Optional aCreationType As WsCreateSc = WsCreateSc.NormalCreation) As IWorksheet Implements IWorksheetProcedures.CreateWorkSheet
            Dim lResult = Me.BusinessObjectFactory.Worksheet.CreateWorksheet(aWorksheetTypeId, aWorksheetTypeVersion, Nothing, Nothing, Nothing)
            ' Hands the freshly created DTO to the session cache under its new ID, so the cache
            ' does not have to build one for this worksheet.
            DirectCast(Me.BusinessObjectFactory.GenericFactorySession, BusinessLayer.EF.IBusinessLayerSession).Cache.GetOrAddWorksheetFullDTO(lResult.ID.Value, Me.BusinessObjectFactory, lResult)
            Return New Worksheet(lResult, Me.API)
        End Function

        Public Sub ChangeStatus(aWorksheet As IWorksheet, aStatusId As System.Decimal) Implements IWorksheetProcedures.ChangeStatus

            ' Needs the concrete Worksheet wrapper to reach InternalDTO. Any other IWorksheet
            ' implementation fails here with InvalidCastException.
            Dim lWorksheet = DirectCast(aWorksheet, Worksheet)

            Me.BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId,
                                                                                  lWorksheet.InternalDTO,
                                                                                  False,
                                                                                  True,
                                                                                  Nothing)
        End Sub

        Public Sub CompleteWorksheet(aId As Decimal) Implements IWorksheetProcedures.CompleteWorksheet

            Me.BusinessObjectFactory.Worksheet.CompleteWorksheet(aId)

        End Sub

        Public Sub CompleteWorksheet(aWorksheetShortDescription As String) Implements IWorksheetProcedures.CompleteWorksheet

            ' Looks the worksheet up by WS_VALUE through a database query only, unlike
            ' GetWorksheetInternal, which checks tracked entities first. A duplicate WS_VALUE
            ' makes SingleOrDefault throw.
            Dim lValue = (From lRndvWs In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWs
                          Where lRndvWs.WS_VALUE = aWorksheetShortDescription
                         ).SingleOrDefault

            If lValue Is Nothing Then
                Throw New BusinessException(String.Format("Worksheet with ShortDescription: '{0}' was not found!", aWorksheetShortDescription))
            End If

            Me.BusinessObjectFactory.Worksheet.CompleteWorksheet(lValue.WS)

        End Sub

        ''' <summary>
        ''' Counts distinct row numbers, so several methods placed on the same row use up only one
        ''' row. For example, with MAX_ROWS 10 and entries on rows 1, 1, 2 and 5, three rows are
        ''' used and 7 is returned.
        ''' </summary>
        Public Function GetNumberOfFreeRows(ByVal aWorksheetID As System.Decimal) As Decimal Implements IWorksheetProcedures.GetNumberOfFreeRows
            Dim lNumberOfSamplesInWorksheet = (From x In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWsScMe
                                               Where x.WS = aWorksheetID
                                               Select x.ROWNR).Distinct.Count

            ' FirstOrDefault is used because WS is matched as a single worksheet, so at most one
            ' MAX_ROWS value is needed.
            Dim lMaxRows = (From x In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWs
                            Where x.WS = aWorksheetID
                            Select x.MAX_ROWS).FirstOrDefault
            Return lMaxRows - lNumberOfSamplesInWorksheet
        End Function

        Public Function GetActiveWorksheets() As List(Of IWorksheet) Implements IWorksheetProcedures.GetActiveWorksheets
            ' Materialises the active worksheets before wrapping each one with the current API
            ' reference.
            Return WrapperConverter.GetWorksheets(Me.BusinessObjectFactory.Worksheets.GetActiveWorksheets.ToList, Me.API).ToList
        End Function

        Public Function GetWorksheetTypes() As List(Of IWorksheetType) Implements IWorksheetProcedures.GetWorksheetTypes
            ' Returns all worksheet types, not only the active ones. GetActiveWorksheetTypes below
            ' is the filtered form.
            Return WrapperConverter.GetWorksheetTypes(Me.BusinessObjectFactory.WorksheetTypes.GetAllWorksheetType.ToList, Me.API).ToList
        End Function
        Public Function GetActiveWorksheetTypes() As List(Of IWorksheetType) Implements IWorksheetProcedures.GetActiveWorksheetTypes
            Return WrapperConverter.GetWorksheetTypes(Me.BusinessObjectFactory.WorksheetTypes.GetActiveWorksheetType.ToList, Me.API).ToList
        End Function
#End Region

#Region "Method management"

        Public Sub AssignMethods(aWorksheetId As System.Decimal, aMethods As List(Of IMethod)) Implements IWorksheetProcedures.AssignMethods
            ' Skips Nothing entries in aMethods. The query is deferred and runs only when ToList
            ' is called in the factory call below.
            Dim lMethods = From lMethod In aMethods
                           Where lMethod IsNot Nothing
                           Select New BusinessLayer.Interfaces.Model.MethodKeys With
                                         {.SampleId = lMethod.Sample,
                                          .ParameterGroup = lMethod.ParameterGroup,
                                          .ParameterGroupNode = lMethod.ParameterGroupNode,
                                          .Parameter = lMethod.Parameter,
                                          .ParameterNode = lMethod.ParameterNode,
                                          .MethodId = lMethod.Method,
                                          .MethodNode = lMethod.MethodNode}

            Me.BusinessObjectFactory.Worksheet.AssignMethods(aWorksheetId, lMethods.ToList)
        End Sub

        Public Sub AssignMethod(aWorksheetId As System.Decimal, aRowNr As System.Decimal, aMethod As IMethod, Optional aFixedPosition As NullableBool = NullableBool.TRUE) Implements IWorksheetProcedures.AssignMethod
            ' Unlike AssignMethods, aMethod is used without a Nothing check, so passing Nothing
            ' raises NullReferenceException. The method is placed at a fixed position unless
            ' aFixedPosition says otherwise.
            Dim lMethod = New BusinessLayer.Interfaces.Model.MethodKeys With
                                 {.SampleId = aMethod.Sample,
                                  .ParameterGroup = aMethod.ParameterGroup,
                                  .ParameterGroupNode = aMethod.ParameterGroupNode,
                                  .Parameter = aMethod.Parameter,
                                  .ParameterNode = aMethod.ParameterNode,
                                  .MethodId = aMethod.Method,
                                  .MethodNode = aMethod.MethodNode}

            Me.BusinessObjectFactory.Worksheet.AssignMethod(aWorksheetId, aRowNr, lMethod, aFixedPosition)
        End Sub

        Public Sub SetFixedPosition(aWorksheetId As System.Decimal, aFixedPosition As NullableBool, Optional aMethod As IMethod = Nothing) Implements IWorksheetProcedures.SetFixedPosition
            Dim lMethod As BusinessLayer.Interfaces.Model.MethodKeys = Nothing
            ' When aMethod is omitted, Nothing is passed as the keys, and the business layer
            ' decides what the call applies to.
            If aMethod IsNot Nothing Then
                lMethod = New BusinessLayer.Interfaces.Model.MethodKeys With
                     {.SampleId = aMethod.Sample,
                      .ParameterGroup = aMethod.ParameterGroup,
                      .ParameterGroupNode = aMethod.ParameterGroupNode,
                      .Parameter = aMethod.Parameter,
                      .ParameterNode = aMethod.ParameterNode,
                      .MethodId = aMethod.Method,
                      .MethodNode = aMethod.MethodNode}
            End If

            Me.BusinessObjectFactory.Worksheet.SetFixedPosition(aWorksheetId, aFixedPosition, lMethod)

        End Sub

        ''' <summary>
        ''' Friend entry point for code inside the assembly. The explicit interface member below
        ''' forwards to it, so both paths share one implementation.
        ''' </summary>
        Friend Function GetWorksheetFreeRows(aWorksheetId As System.Decimal) As List(Of Decimal)
            Return Me.BusinessObjectFactory.Worksheet.GetWorksheetFreeRows(aWorksheetId)
        End Function

        Private Function IWorksheetProcedures_GetWorksheetFreeRows(aWorksheetId As System.Decimal) As List(Of Decimal) Implements IWorksheetProcedures.GetWorksheetFreeRows
            Return Me.GetWorksheetFreeRows(aWorksheetId)
        End Function

#End Region

#Region "Sample assignments"

        ''' <summary>
        ''' Returns Nothing when the sample is not on the worksheet instead of throwing. Callers
        ''' must test the result.
        ''' </summary>
        Public Function FindSample(aWorksheetId As System.Decimal, aSampleId As System.Decimal) As IWorksheetDetailsRow Implements IWorksheetProcedures.FindSample
            Dim lNewDTO = Me.BusinessObjectFactory.Worksheet.FindSample(aWorksheetId, aSampleId)
            If lNewDTO IsNot Nothing Then
                Return New WorksheetDetailsRow(lNewDTO.WorkSheetID, lNewDTO.SampleID, lNewDTO.RowNumber)
            End If

            Return Nothing
        End Function

        Public Sub AssignSample(aWorksheet As IWorksheet, aRowNr As System.Decimal, aSampleId As System.Decimal) Implements IWorksheetProcedures.AssignSample
            ' Stores the assignment first. If this call throws, the cached worksheet DTO is left
            ' unchanged.
            Me.BusinessObjectFactory.Worksheet.AssignSample(aWorksheet.ID, aRowNr, aSampleId)

            ' Updates the DTO held by the wrapper so that its sample list reflects the new
            ' assignment without reloading the worksheet.
            Dim lBO = aWorksheet.GetInternalDTO(Of WorksheetFullDTO)()
            Dim lSample = Me.BusinessObjectFactory.Sample.GetFull(aSampleId)

            ' The sample list may not have been created yet, so it is built on first use.
            If lBO.Samples Is Nothing Then
                lBO.Samples = New List(Of SampleFullDTO)
            End If
            lBO.Samples.Add(lSample)

        End Sub

        Public Sub AssignAttribute(aWorksheet As IWorksheet, aAttribute As Model.IAttribute) Implements IWorksheetProcedures.AssignAttribute
            ' Changes the attribute's own internal DTO, so the attribute passed in keeps this
            ' worksheet as its parent after the call.
            Dim lAttr = aAttribute.GetInternalDTO(Of AttributeDTO)()
            lAttr.ParentId = aWorksheet.ID

            Me.BusinessObjectFactory.WorksheetAttributes.AssignAttribute(lAttr)
        End Sub

        Public Sub RemoveAttribute(aWorksheet As IWorksheet, aAttribute As Model.IAttribute) Implements IWorksheetProcedures.RemoveAttribute
            Dim lAttr = aAttribute.GetInternalDTO(Of AttributeDTO)()
            ' Both ParentId and Sequence are set so the delete targets this worksheet's specific
            ' attribute entry.
            lAttr.ParentId = aWorksheet.ID
            ' Sequence is taken from aAttribute itself.
            lAttr.Sequence = aAttribute.Sequence

            Me.BusinessObjectFactory.WorksheetAttributes.DeleteAttribute(lAttr)
        End Sub
#End Region

#Region "Worksheet helper (private) functions"

        ''' <summary>
        ''' The ID path goes only through the session cache, which loads the full DTO through the
        ''' factory when needed.
        ''' </summary>
        Private Function GetWorksheetInternal(aWorksheetId As Decimal) As WorksheetFullDTO
            Return DirectCast(Me.BusinessObjectFactory.GenericFactorySession, BusinessLayer.EF.IBusinessLayerSession).Cache.GetOrAddWorksheetFullDTO(aWorksheetId, Me.BusinessObjectFactory, Nothing)
        End Function

        Private Function GetWorksheetInternal(aWorksheetShortDescription As String) As WorksheetFullDTO

            ' Searches entities the context already tracks before querying. DbSet.Local also holds
            ' added entities that are not yet saved, so a worksheet created in this session can be
            ' found by name.
            Dim lValue = (From ix In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWs.Local
                          Where ix.WS_VALUE = aWorksheetShortDescription).SingleOrDefault

            If lValue Is Nothing Then
                ' Falls back to the database only when no tracked entity matches. A duplicate
                ' WS_VALUE makes either query throw.
                lValue = (From ix In Me.BusinessObjectFactory.GenericFactorySession.Context.RndvWs
                          Where ix.WS_VALUE = aWorksheetShortDescription).SingleOrDefault
            End If

            If lValue Is Nothing Then
                Throw New BusinessException(String.Format("Worksheet with ShortDescription: '{0}' was not found!", aWorksheetShortDescription))
            End If

            ' The name is turned into the WS ID so that name and ID lookups go through the same
            ' cache entry.
            Dim lDTO = DirectCast(Me.BusinessObjectFactory.GenericFactorySession, BusinessLayer.EF.IBusinessLayerSession).Cache.GetOrAddWorksheetFullDTO(lValue.WS, Me.BusinessObjectFactory, Nothing)

            Return lDTO
        End Function
#End Region

    End Class

End Namespace
