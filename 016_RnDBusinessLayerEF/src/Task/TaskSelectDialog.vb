' Prepares a task's select dialog and runs the task's stored query. When the dialog opens, the
' full task definition is loaded. A custom function named by the info field's POSTACTION_CF gets
' the live info card and the task keys, and the settings it returns are copied onto matching keys.
' While that function runs, saving and data-layer synchronization are switched off.
' GetSelectDialogResult fetches the SQL text for a task id and version through GetSqlStatement,
' binds substitution values sent as JSON, and returns the rows as JSON. GetSubstitutions lists the
' substitution expressions found in a query.
Imports RnD.BusinessLayer.EF.QueryObject
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Common.Exceptions
Imports RnD.Common.FileManagement
Imports RnD.Common.FileTransfer
Imports RnD.FileManagement
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Task
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Extensions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.SubstitutionSyntax
Imports LorriVio.Logger
Namespace Task
    Public Class TaskSelectDialog
        Inherits BusinessObject
        Implements ITaskSelectDialog

        Private Shared Log As ILog = LogManager.GetLogger(GetType(TaskSelectDialog))

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#Region "Implementations for ITaskSelectDialog"

        <PostSharp.Aspects.DescribeMethodProfiling()> Friend Function OnOpenDialog(aTaskId As Decimal, aInfoFieldId As Decimal, aInfoFieldNodeNumber As Decimal, aInfoCardId As Decimal, aInfoCardNodeNumber As Decimal,
                                                                                   aRootDTO As RnD.BusinessLayer.Interfaces.Model.Interfaces.IHasInfoCards) As TaskDefinitionFullDTO Implements ITaskSelectDialog.OnOpenDialog
            Dim taskDefinition As TaskDefinitionFullDTO = New TaskDefinition(Session).GetFull("selectDialog", aTaskId)

            ' With no task keys, the custom function is never resolved or called, and the
            ' definition is returned with only SqlValue cleared.
            If taskDefinition.TaskKeys.Any() Then
                ' Each key DTO is wrapped so the custom function works through ITaskKeyDefinition
                ' rather than the DTOs themselves.
                Dim taskKeyDefinitioen = New List(Of ITaskKeyDefinition)
                For Each taskKeyDto In taskDefinition.TaskKeys
                    Dim taskKeyDef = New TaskKeyDefinition(taskKeyDto)
                    taskKeyDefinitioen.Add(taskKeyDef)
                Next

                ' arbeits Daten holen'
                Dim infoCardDto As InfoCardFullDTO = aRootDTO.InfoCards.FirstOrDefault(Function(x) x.ID.Value = aInfoCardId AndAlso x.InfoCardNodeNumber.Value = aInfoCardNodeNumber)
                ' If no card matches, infoCardDto is Nothing and this line throws a
                ' NullReferenceException. If the card has no matching field, First throws an
                ' InvalidOperationException.
                Dim infoFieldDto As InfoFieldFullDTO = infoCardDto.InfoFields.First(Function(x) x.ID.Value = aInfoFieldId AndAlso x.InfoFieldNodeNumber.Value = aInfoFieldNodeNumber)
                ' The database row for the field, found by id and object version, supplies the
                ' custom function name in POSTACTION_CF.
                Dim infoFieldWrapper As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, infoFieldDto.ID, infoFieldDto.ObjectVersion)
                If infoFieldWrapper Is Nothing Then Throw New BusinessException(GetTranslatedException("InfoFieldNotFound"))

                Dim customizationObject As ICustomizationObject = Session.CustomizationObjectFactory.BusinessLayerAPI.GetCustomizationObject(aRootDTO)
                Dim customFunction As CustomFunctionTypes.IButtonSelectDialogFunction = CustomFunctionResolver.GetCustomFunction(Of CustomFunctionTypes.IButtonSelectDialogFunction)(infoFieldWrapper.POSTACTION_CF)
                Dim currentInfoCard = Session.CustomizationObjectFactory.BusinessLayerAPI.GetInfoCardInstance(infoCardDto, customizationObject)

                ' The resolver's result is checked only here, after the card instance has already
                ' been built.
                If customFunction Is Nothing Then Throw New BusinessException(String.Format(GetTranslatedException("NoCustomFunction"), infoFieldWrapper.POSTACTION_CF))

                ' Saving and synchronization are disabled before the custom function runs, so
                ' changes it makes to the card instance are neither saved nor pushed to the data
                ' layer. The Finally block re-enables them in reverse order.
                Session.SaveChangesDisabled = True
                currentInfoCard.DataLayerSyncronizationEnabled = False

                For Each infofield As IHasChangeTracking In currentInfoCard.InfoFields.Cast(Of IHasChangeTracking)()
                    infofield.DataLayerSyncronizationEnabled = False
                Next

                Dim newDefinition = New List(Of ITaskKeyDefinition)
                Try
                    ' The scope wraps only the custom call, so only custom code is timed.
                    Using stopWatchScope = New CustomCodeStopwatchScope(Session, customFunction)

                        newDefinition = customFunction.OnDialogOpen(currentInfoCard, taskKeyDefinitioen)
                    End Using

                Catch e As Exception
                    ' The underlying exception is written only to the log. The caller receives a
                    ' translated BusinessException formatted with the function name and a type
                    ' name.
                    Dim message As String = $"Custom function invocation '{infoFieldWrapper.POSTACTION_CF}' of type '{GetType(CustomFunctionTypes.IPostInfofieldEditAction).Name}' failed!"
                    Log.[Error](message, e)
                    Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocationFailed"), infoFieldWrapper.POSTACTION_CF, GetType(CustomFunctionTypes.IPostInfofieldEditAction).Name))
                Finally
                    ' This runs whether the custom function returned or threw, so the session and
                    ' the card are never left with saving or synchronization disabled.
                    For Each infofield As IHasChangeTracking In currentInfoCard.InfoFields.Cast(Of IHasChangeTracking)()
                        infofield.DataLayerSyncronizationEnabled = True
                    Next
                    currentInfoCard.DataLayerSyncronizationEnabled = True
                    Session.SaveChangesDisabled = False
                End Try

                For Each definition In newDefinition
                    For Each taskKey In taskDefinition.TaskKeys
                        ' A key is updated only when both ColumnID and Sequence match. For
                        ' example, a definition with TaskKeyId 5 and Sequence 2 changes only the
                        ' key with ColumnID 5 and Sequence 2. Definitions that match no key are
                        ' ignored, and if several match one key, the last one wins.
                        If taskKey.ColumnID = definition.TaskKeyId And taskKey.Sequence = definition.Sequence Then
                            taskKey.DefaultValue = definition.DefaultValue
                            taskKey.IsHidden = definition.IsHidden
                            taskKey.IsMandatory = definition.IsMandatory
                            taskKey.IsProtected = definition.IsProtected
                            taskKey.SqlStatement = definition.SqlStatement
                            ' TaskKeyValueSource is replaced with the encrypted SQL only when the
                            ' new statement is non-empty. Otherwise it keeps its earlier value,
                            ' even though SqlStatement was just overwritten.
                            If definition.SqlStatement IsNot Nothing AndAlso definition.SqlStatement <> String.Empty Then
                                taskKey.TaskKeyValueSource = MultiColumn.MultiColumnValueList.SqlStatementEncryption.EncryptString(definition.SqlStatement)
                            End If
                        End If

                    Next

                Next
            End If

            ' SqlValue is cleared on both paths, whether or not task keys exist.
            taskDefinition.SqlValue = String.Empty
            Return taskDefinition
        End Function

        <PostSharp.Aspects.DescribeMethodProfiling()> Friend Function GetSelectDialogResult(aTaskId As Decimal, aVersion As Decimal, aSubstitutionValues As String) As String Implements ITaskSelectDialog.GetSelectDialogResult

            ' The table stays empty when no SQL text is found or no command is built, so the
            ' caller then receives an empty serialized table.
            Dim resultDataTable As DataTable = New DataTable()
            Dim sqlCommand As String = GetSqlStatement(aTaskId, aVersion)
            If sqlCommand IsNot Nothing Then
                sqlCommand = SqlQueryMethods.TryGetCleanSqlQuery(sqlCommand)
                ' aSubstitutionValues is a JSON-serialized DataTable. Its contents supply the
                ' values for the substitutions detected in the cleaned query.
                Dim substitutions = (New SqlQueryMethods(Session)).GetSubstitutionsFromQuery(sqlCommand, JsonConvert.DeserializeObject(Of DataTable)(aSubstitutionValues))
                ' TryCast gives Nothing when the context's connection is not a SqlConnection, and
                ' that Nothing is passed on to GetSqlCommand.
                Using aCommand As SqlCommand = SqlQueryMethods.GetSqlCommand(sqlCommand, substitutions, TryCast(Session.Context.Database.Connection, SqlConnection))
                    If aCommand IsNot Nothing Then
                        Using dataAdapter As SqlDataAdapter = New SqlDataAdapter(aCommand)
                            dataAdapter.Fill(resultDataTable)
                        End Using
                    End If
                End Using
            End If
            For Each column As DataColumn In resultDataTable.Columns
                ' Spaces are removed from column names, so a column "Order No" is serialized as
                ' "OrderNo".
                column.ColumnName = column.ColumnName.Replace(" ", "")
            Next
            Return JsonConvert.SerializeObject(resultDataTable)
        End Function

        <PostSharp.Aspects.DescribeMethodProfiling()> Private Function GetSqlStatement(aTaskId As Decimal, aVersion As Decimal) As String Implements ITaskSelectDialog.GetSqlStatement
            ' The row is matched on both TK and VERSION. If none matches, the method returns
            ' Nothing, and GetSelectDialogResult then skips the query.
            Dim resultingRndvTK As RndvTk = Session.Context.RndvTk.FirstOrDefault(Function(x) x.TK = aTaskId AndAlso x.VERSION = aVersion)
            Return If((resultingRndvTK Is Nothing), Nothing, resultingRndvTK.SQLTEXT)
        End Function

        ''' <summary>
        ''' Parsing is delegated to a SqlQueryMethods instance bound to the current session. Unlike
        ''' the binding step, no substitution values are applied here.
        ''' </summary>
        <PostSharp.Aspects.DescribeMethodProfiling()> Friend Function GetSubstitutions(aSqlCommand As String) As List(Of SubstitutionEvaluators.SubstitutionExpression)
            Return (New SqlQueryMethods(Session)).GetSubstitutions(aSqlCommand)
        End Function
#End Region

    End Class
End Namespace
