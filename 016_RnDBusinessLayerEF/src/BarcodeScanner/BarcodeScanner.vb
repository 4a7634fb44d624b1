' Hands barcode scans to a customer-supplied scan function that is looked up by name on each call,
' then returns that function's response. Each of the four scan entry points follows the same path:
' resolve the function, check its inputs, run it inside a stopwatch scope, and on any failure log
' the original exception and throw a translated BusinessException instead. The worksheet variant
' first builds a customization object from the selected cells through the private DTO lookups. The
' plate variant first confirms that the plate and the well exist. The worklist variant reshapes
' the returned methods into header DTOs. The scanner preamble is read separately from the system
' settings table.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.BarcodeScanner
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.Common.Model.BarcodeScanner
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.BarcodeScanner
Imports LorriVio.Logger

Namespace BarcodeScanner

    Public Class BarcodeScanner
        Inherits BusinessObject
        Implements IBarcodeScanner

        ''' <summary>
        ''' Shared by all instances, so every scanner logs under this one class logger.
        ''' </summary>
        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(BarcodeScanner))

        ' the system setting that holds the scanner's preamble, and the customer scan function's name
        Private Const BarcodeSettingName As String = "BARCODE_PREAMBLE"
        ''' <summary>
        ''' Used as the lookup name when resolving the custom function, and also as the name shown
        ''' in log and error messages.
        ''' </summary>
        Private Const barcodeScannerCustomFunction As String = "BarcodeScanner.vb"

        Private mPlate As Plate.Plate
        ''' <summary>
        ''' Created on first access and then reused for the life of this object, so a scanner that
        ''' never handles a plate scan never builds a Plate helper.
        ''' </summary>
        Private ReadOnly Property Plate As Plate.Plate
            Get
                If (mPlate Is Nothing) Then
                    mPlate = New Plate.Plate(Session)
                End If
                Return mPlate
            End Get
        End Property

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Public Function GetPreamble() As String Implements IBarcodeScanner.GetPreamble
            ' Returns the value of the first matching setting row, or Nothing when no
            ' BARCODE_PREAMBLE row exists.
            Return Session.Context.RndvSystem.Where(Function(lRndvSystem) lRndvSystem.SETTING_NAME = BarcodeSettingName).Select(Function(lRndvSystem) lRndvSystem.SETTING_VALUE).FirstOrDefault
        End Function

        Public Function ExecuteScan(ByVal aScannedValue As String) As RnD.Common.Model.BarcodeScanner.IBarcodeScanResponse Implements IBarcodeScanner.ExecuteScan
            Dim lBarcodeScanResponse As RnD.Model.BarcodeScanner.BarcodeScanResponse = Nothing
            ' Resolved again on every call rather than cached, so each scan uses whatever the
            ' resolver returns at that moment.
            Dim lCustomFunction As IBarcodeScannerFunction = CustomFunctionResolver.GetCustomFunction(Of IBarcodeScannerFunction)(barcodeScannerCustomFunction)
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoBarcodeScannerFunction"))
            End If
            Try
                ' The scope covers only the custom call and is disposed even when Execute throws,
                ' so the timing always stops before the Catch runs.
                Using New Utilities.CustomCodeStopwatchScope(Session, lCustomFunction)
                    lBarcodeScanResponse = lCustomFunction.Execute(aScannedValue)
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format("Custom function '{0}' invocation failed!", barcodeScannerCustomFunction)
                Log.Error(msg, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), barcodeScannerCustomFunction))
            End Try
            ' This can be Nothing if the custom function returns Nothing, because this method does
            ' not check the result.
            Return lBarcodeScanResponse
        End Function

        ''' <summary>
        ''' Supplies the property names used as keys into each cell's Id dictionary. The method and
        ''' method-cell lookups below read their composite keys through it.
        ''' </summary>
        Private mEntityIdPropertyNames As New Worksheet.WorksheetDetailsDataSource.EntityIdPropertyNames
        ''' <summary>
        ''' aSelectedRow is passed straight to the custom function. Only aSelectedCell is used here,
        ''' to build the customization object.
        ''' </summary>
        Public Function ExecuteWorksheetDetailsScan(ByVal aWorksheetId As Decimal, ByVal aScannedValue As String, ByVal aSelectedRow As Decimal?, ByVal aSelectedCell As WorksheetDetailsSavableDataDTO) As RnD.Common.Model.BarcodeScanner.IBarcodeScanInDetailsReponse Implements IBarcodeScanner.ExecuteWorksheetDetailsScan
            Dim lBarcodeScanInDetailsReponse As New RnD.Model.BarcodeScanner.BarcodeScanInDetailsReponse
            Dim lCustomFunction As IBarcodeScannerFunction = CustomFunctionResolver.GetCustomFunction(Of IBarcodeScannerFunction)(barcodeScannerCustomFunction)
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoBarcodeScannerFunction"))
            End If
            ' Stays Nothing when aSelectedCell is Nothing or when no cell has one of the three
            ' handled object types. In that case the custom function receives Nothing.
            Dim lCustomizationObject As Global.RnD.Model.ICustomizationObject = Nothing
            If lCustomFunction IsNot Nothing AndAlso aSelectedCell IsNot Nothing Then
                For Each lRowData In aSelectedCell.Rows
                    For Each lCellData In lRowData.Cells
                        ' Each matching cell overwrites the previous result, so the object passed
                        ' on comes from the last Sample, Method or MethodCell cell visited. Cells
                        ' of any other object type are skipped.
                        Select Case lCellData.ObjectType
                            Case ObjectType.Sample
                                ' The lookup throws a BusinessException if the row's sample is
                                ' missing, so one bad row aborts the whole scan before the custom
                                ' function is called.
                                Dim lSample = GetSampleDto(lRowData, lCellData)
                                lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lSample)
                            Case ObjectType.Method
                                Dim lMethod = GetMethodDto(lRowData, lCellData)
                                lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethod)
                            Case ObjectType.MethodCell
                                Dim lMethodCell = GetMethodCellDto(lRowData, lCellData)
                                lCustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(lMethodCell)
                        End Select
                    Next
                Next
            End If
            Try
                Using New Utilities.CustomCodeStopwatchScope(Session, lCustomFunction)
                    ' The response object created at the declaration is replaced by whatever the
                    ' custom function returns, including Nothing.
                    lBarcodeScanInDetailsReponse = lCustomFunction.ExecuteForWorksheetDetails(aWorksheetId, aScannedValue, aSelectedRow, lCustomizationObject)
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format("Custom function '{0}' invocation failed!", barcodeScannerCustomFunction, ex.Message)
                Log.Error(msg, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), barcodeScannerCustomFunction, ex.Message))
            End Try
            Return lBarcodeScanInDetailsReponse
        End Function

        Public Function ExecutePlateDetailsScan(ByVal aPlateId As Decimal, ByVal aScannedValue As String, ByVal aSelectedRow As Decimal, ByVal aSelectedColumn As Decimal) As RnD.Common.Model.BarcodeScanner.IBarcodeScanInDetailsReponse Implements IBarcodeScanner.ExecutePlateDetailsScan
            Dim lBarcodeScanInDetailsReponse As New RnD.Model.BarcodeScanner.BarcodeScanInDetailsReponse
            Dim lCustomFunction As IBarcodeScannerFunction = CustomFunctionResolver.GetCustomFunction(Of IBarcodeScannerFunction)(barcodeScannerCustomFunction)
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoBarcodeScannerFunction"))
            End If
            ' Both existence checks run before the custom function, so a scan against an unknown
            ' plate or well never reaches customer code.
            Dim lPlate = Plate.GetPlate(aPlateId)
            If lPlate Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("PlateNotFound"), aPlateId))
            End If
            ' The well is looked up by the plate's PT and PT_VERSION plus the selected row and
            ' column. The result is used only to confirm the well exists and is not passed on.
            Dim lPlateWell As RndvPltWell = Session.Context.RndvPltWell.FindFast(Session.Context, lPlate.PT, lPlate.PT_VERSION, aSelectedRow, aSelectedColumn)
            If lPlateWell Is Nothing Then
                Throw New BusinessException(GetTranslatedException("WellNotFound"))
            End If
            Try
                Using New Utilities.CustomCodeStopwatchScope(Session, lCustomFunction)
                    ' The custom function receives the plate id and position, not the resolved
                    ' plate or well records.
                    lBarcodeScanInDetailsReponse = lCustomFunction.ExecuteForPlateDetails(aPlateId, aScannedValue, aSelectedRow, aSelectedColumn)
                End Using
            Catch ex As Exception
                Dim msg As String = String.Format("Custom function '{0}' invocation failed!", barcodeScannerCustomFunction, ex.Message)
                Log.Error(msg, ex)
                Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), barcodeScannerCustomFunction, ex.Message))
            End Try
            Return lBarcodeScanInDetailsReponse
        End Function

        Public Function ExecuteWorklistScan(ByVal aScannedValue As String) As RnD.BusinessLayer.Interfaces.Model.BarcodeScanWorklistResponseDTO Implements IBarcodeScanner.ExecuteWorklistScan
            ' This is returned even when the custom function yields Nothing. In that case Message,
            ' MessageType and Methods keep their default values.
            Dim lResponse As New RnD.BusinessLayer.Interfaces.Model.BarcodeScanWorklistResponseDTO
            Dim lCustomFunction As IBarcodeScannerFunction = CustomFunctionResolver.GetCustomFunction(Of IBarcodeScannerFunction)(barcodeScannerCustomFunction)
            If lCustomFunction Is Nothing Then
                Throw New BusinessException(GetTranslatedException("NoBarcodeScannerFunction"))
            End If
            Dim lBarcodeScanWorklistResponse As RnD.Model.BarcodeScanner.BarcodeScanWorklistResponse = Nothing
            If lCustomFunction IsNot Nothing Then
                Try
                    Using New Utilities.CustomCodeStopwatchScope(Session, lCustomFunction)
                        lBarcodeScanWorklistResponse = lCustomFunction.ExecuteForWorklist(aScannedValue)
                    End Using
                Catch ex As Exception
                    Dim msg As String = String.Format("Custom function '{0}' invocation failed!", barcodeScannerCustomFunction)
                    Log.Error(msg, ex)
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), barcodeScannerCustomFunction))
                End Try
            End If
            ' Only a non-Nothing response is copied into the DTO. The message fields are taken
            ' over unchanged.
            If lBarcodeScanWorklistResponse IsNot Nothing Then
                lResponse.Message = lBarcodeScanWorklistResponse.Message
                lResponse.MessageType = lBarcodeScanWorklistResponse.MessageType
                ' A fresh list is created so the result holds only the methods from this scan.
                lResponse.Methods = New List(Of MethodHeaderDTO)
                For Each lMethod In lBarcodeScanWorklistResponse.Methods
                    ' Each returned method is converted to a full DTO through the customization
                    ' API. Only its identifying header fields are then copied, so any other data
                    ' on the full DTO is dropped.
                    Dim lMethodFullDTO = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInstance(Of MethodFullDTO)(lMethod)
                    lResponse.Methods.Add(New MethodHeaderDTO With
                                          {
                                            .SampleId = lMethodFullDTO.SampleId,
                                            .ParameterGroup = lMethodFullDTO.ParameterGroup,
                                            .ParameterGroupNode = lMethodFullDTO.ParameterGroupNode,
                                            .Parameter = lMethodFullDTO.Parameter,
                                            .ParameterNode = lMethodFullDTO.ParameterNode,
                                            .ID = lMethodFullDTO.ID,
                                            .MethodNode = lMethodFullDTO.MethodNode
                                          })
                Next
            End If
            Return lResponse
        End Function

        Private Function GetSampleDto(ByVal aRowData As WorksheetDetailsSavableDataDTO.RowDTO, ByVal aCellData As WorksheetDetailsSavableDataDTO.CellDTO) As SampleHeaderDTO
            ' Looked up by the row's SampleId alone. A missing sample raises a translated
            ' SampleNotFound error instead of returning Nothing.
            Dim lRndvSc As SampleSequenceRecord = Session.Context.RndvSc.FindFast(Session.Context, aRowData.SampleId)
            If lRndvSc Is Nothing Then
                Throw New BusinessException(String.Format(GetTranslatedException("SampleNotFound")))
            End If
            Dim lSample As New SampleHeaderDTO
            ' The sample sequence record is copied field by field into a new header DTO, so the
            ' caller never holds the entity itself.
            Common.CustomMapper.Map(lRndvSc, lSample)
            Return lSample
        End Function

        Private Function GetMethodDto(ByVal aRowData As WorksheetDetailsSavableDataDTO.RowDTO, ByVal aCellData As WorksheetDetailsSavableDataDTO.CellDTO) As MethodHeaderDTO
            Dim lRndvScMe As RndvScMe
            Try
                ' The method key has seven parts: the row's sample id plus six entries read from
                ' the cell's Id dictionary by property name. If any name is absent, the indexer
                ' raises KeyNotFoundException.
                lRndvScMe = Session.Context.RndvScMe.FindFast(Session.Context, aRowData.SampleId, aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterGroupIdProperty),
                                                              aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterGroupNodeProperty),
                                                              aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterIdProperty),
                                                              aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterNodeProperty),
                                                              aCellData.Id(mEntityIdPropertyNames.MethodCellIds.MethodIdProperty),
                                                              aCellData.Id(mEntityIdPropertyNames.MethodCellIds.MethodNodeProperty))
            Catch ex As KeyNotFoundException
                ' Lists every entry the cell actually holds. For example, a cell with only a
                ' parameter group and a parameter id yields two key=value pairs, which shows the
                ' user which parts of the key were supplied.
                Dim listString As String = String.Join(", ", aCellData.Id.Select(Function(pair) $"{pair.Key}={pair.Value}"))
                Throw New BusinessException(String.Format(GetTranslatedException("PrimaryKeyListMethodIncomplete"), listString))
            End Try
            ' Unlike the incomplete-key case, all key parts were present here but no matching row
            ' exists. The same key listing is reused in a different translated message.
            If lRndvScMe Is Nothing Then
                Dim keyValues As String = String.Join(", ", aCellData.Id.Select(Function(kvp) $"{kvp.Key}={kvp.Value}"))
                Throw New BusinessException(String.Format(GetTranslatedException("MethodWithKeysNotFound"), keyValues))
            End If
            Dim lMethod As New MethodHeaderDTO
            ' The method entity is copied into a new header DTO, which is what the customization
            ' object factory receives.
            Common.CustomMapper.Map(lRndvScMe, lMethod)
            Return lMethod
        End Function

        Private Function GetMethodCellDto(ByVal aRowData As WorksheetDetailsSavableDataDTO.RowDTO, ByVal aCellData As WorksheetDetailsSavableDataDTO.CellDTO) As MethodCellHeaderDTO
            Dim lRndvScMeCell As RndvScMeCell
            Try
                ' Uses the same six cell keys as the method lookup plus the cell id, making seven
                ' dictionary reads. A missing cell id therefore also lands in the
                ' KeyNotFoundException handler.
                lRndvScMeCell = Session.Context.RndvScMeCell.FindFast(Session.Context, aRowData.SampleId, aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterGroupIdProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterGroupNodeProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterIdProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.ParameterNodeProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.MethodIdProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.MethodNodeProperty),
                                                                  aCellData.Id(mEntityIdPropertyNames.MethodCellIds.CellIdProperty))
            Catch ex As KeyNotFoundException
                Dim listString As String = String.Join(", ", aCellData.Id.Select(Function(pair) $"{pair.Key}={pair.Value}"))

                ' Uses the method-cell variant of the incomplete-key message, so the user can tell
                ' a cell lookup failure from a method lookup failure.
                Throw New BusinessException(String.Format(GetTranslatedException("PrimaryKeyListMethodCellIncomplete"), listString))
            End Try
            If lRndvScMeCell Is Nothing Then
                Dim keyValues As String = String.Join(", ", aCellData.Id.Select(Function(kvp) $"{kvp.Key}={kvp.Value}"))
                ' This is raised only when all key parts were supplied but no method cell matches
                ' them.
                Throw New BusinessException(String.Format(GetTranslatedException("MethodCellWithKeysNotFound"), keyValues))
            End If
            Dim lMetodCell As New MethodCellHeaderDTO
            ' The method cell entity is mapped onto a new header DTO, which the worksheet scan
            ' then wraps as a customization object.
            Common.CustomMapper.Map(lRndvScMeCell, lMetodCell)
            Return lMetodCell
        End Function

    End Class

End Namespace
