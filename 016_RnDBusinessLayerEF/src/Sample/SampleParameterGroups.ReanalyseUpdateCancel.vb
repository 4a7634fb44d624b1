' Handles three operations on the parameter groups of a sample: reanalysis, batch update and
' cancellation, plus choosing how a parameter-group stub is built from a mixed DTO. Each
' group-level operation also passes its work on to the group's parameters through
' SampleParameters, and Update further delegates to Attributes and AccessRights. Group rows are
' looked up in Session.Context by sample, parameter group and node. Parameter failures are either
' ignored, as in reanalysis, or collected and rethrown together, as in update and cancel, so one
' bad item does not stop the rest.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    ''' <summary>
    ''' Contains methods for business operations with sample parameter groups.
    ''' </summary>
    Partial Public Class SampleParameterGroups
        Inherits SavableBusinessObject(Of InitializerStub, ParameterGroupStub, ParameterGroupFullDTO)
        Implements ISampleParameterGroups

        ''' <inherits>
        ''' <link>RnD.BusinessLayer.Interfaces.Sample.ISampleParameterGroups.ReanalyseParameterGroup</link>
        ''' </inherits>
        Friend Function ReanalyseParameterGroup(aParameterGroupFullDto As ParameterGroupFullDTO) As ParameterGroupFullDTO
            Dim lParameterGroupFullDto = aParameterGroupFullDto
            Dim fetchedAvailablePgs = Session.Context.RndvScPg
            ' Single throws unless exactly one view row matches the sample, group and node. A
            ' group that has never started execution has a null start date and is returned
            ' unchanged, with only a log entry.
            Dim lastExecutionStartDate = (From lPg In fetchedAvailablePgs
                                          Where lPg.SC = lParameterGroupFullDto.SampleId AndAlso lPg.PG = lParameterGroupFullDto.ParameterGroup AndAlso lPg.PGNODE = lParameterGroupFullDto.ParameterGroupNode
                                          Select lPg.EXEC_START_DATE).Single
            If Not lastExecutionStartDate.HasValue Then
                Log.InfoFormat("ParameterGroup '{0}' has no execution start date, reanalysis will not happen!", lParameterGroupFullDto.ShortDescription)
                Return lParameterGroupFullDto
            End If
            ' The group's life cycle must exist and must name a status after reanalysis. Otherwise
            ' a BusinessException stops the operation before any data changes.
            Dim life_cycle = Me.Session.Context.RndvLc.FindFast(Me.Session.Context, lParameterGroupFullDto.LifeCycle, lParameterGroupFullDto.LifeCycleVersion)
            ' Starts at zero and is handed to the authorizer. Whatever value it holds after that
            ' call is recorded as TR_NO in the reanalysis event.
            Dim SS_TRANS_NO As Decimal
            If life_cycle Is Nothing Then
                Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "Life cycle '{0}' with version '{1}' was not found.", lParameterGroupFullDto.LifeCycle, lParameterGroupFullDto.LifeCycleVersion))
            End If
            Dim ssAfterReanalysis = life_cycle.SS_AFTER_REANALYSIS
            If Not ssAfterReanalysis.HasValue Then
                Throw New BusinessException(String.Format(Constants.CustomConstants.Culture, "The Life cycle '{0}' with version '{1}' does not have status after reanalysis specified.", lParameterGroupFullDto.LifeCycle, lParameterGroupFullDto.LifeCycleVersion))
            End If


            ' The allow-modify check is switched off only for the authorization call. The saved
            ' setting is then put back so that later checks in the session behave as before.
            Dim isAllowModifyCheckDisabled = Session.Configuration.IsAllowModifyCheckDisabled
            Session.Configuration.IsAllowModifyCheckDisabled = True
            Dim objectAuthorization = Session.Authorizer.SampleParameterGroupTransitionAuthorised(lParameterGroupFullDto, life_cycle.SS_AFTER_REANALYSIS, False, SS_TRANS_NO)
            Session.Configuration.IsAllowModifyCheckDisabled = isAllowModifyCheckDisabled
            If objectAuthorization.IsAuthorized Then
                ' Clearing the execution dates and executor returns the group to a
                ' not-yet-executed state. A null reanalysis counter stays null instead of becoming
                ' 1; for example, 2 becomes 3.
                Dim lPg = Session.Context.RndvScPg.FindFast(Session.Context, lParameterGroupFullDto.SampleId, lParameterGroupFullDto.ParameterGroup, lParameterGroupFullDto.ParameterGroupNode)
                lPg.EXEC_END_DATE = Nothing
                lPg.EXEC_START_DATE = Nothing
                lPg.EXECUTOR = Nothing
                lPg.ALLOW_MODIFY = AllowModify.NoModify 'Changed on 2018-04-25, because for REANALYZED status, everything should be disabled
                lPg.REANALYSIS = If(lPg.REANALYSIS Is Nothing, Nothing, lPg.REANALYSIS + 1D)
                lPg.WHAT = What.Transisted_to_status_REANALYZED.GetDescription
                ' A BusinessException from one parameter is swallowed so the remaining parameters
                ' are still reanalysed. Exceptions of other types propagate and end the loop.
                For Each lParamDto As ParameterFullDTO In lParameterGroupFullDto.Parameters
                    Try
                        SampleParameters.ReanalyseParameter(lParamDto)
                    Catch ex As BusinessException
                    End Try
                Next
                ' The event is written after the parameters are processed and takes its status and
                ' version values from the row fetched above.
                InsertEvent(lPg, EventType.ParameterGroupReanalysed, New CustomKeyValuePair(Of String, Object)("TR_NO", SS_TRANS_NO), New CustomKeyValuePair(Of String, Object)("SS_FROM", lPg.SS), New CustomKeyValuePair(Of String, Object)("LC_SS_FROM", lPg.SS), New CustomKeyValuePair(Of String, Object)("PP_VERSION", lPg.PP_VERSION))
            Else
                ' When authorization is refused, nothing on the row has been changed yet, and the
                ' authorizer's message becomes the exception text.
                Throw New BusinessException(objectAuthorization.AuthorizationResultMessage)
            End If
            Return lParameterGroupFullDto
        End Function

        ''' <inherits>
        ''' <link>RnD.BusinessLayer.Interfaces.Sample.ISampleParameterGroups.ReanalyseParameterGroup</link>
        ''' </inherits>
        Private Function ISampleParameterGroups_ReanalyseParameterGroup(aParameterGroupFullDto As ParameterGroupFullDTO) As ParameterGroupFullDTO Implements ISampleParameterGroups.ReanalyseParameterGroup
            Return ReanalyseParameterGroup(aParameterGroupFullDto)
        End Function


        Public Sub Update(aNewParameterGroups As List(Of ParameterGroupFullDTO), aOldParameterGroups As List(Of ParameterGroupFullDTO)) Implements ISampleParameterGroups.Update
            CompareObjectsUtils.GetObjectComparer(GetType(ParameterGroupFullDTO)).Compare(aNewParameterGroups, aOldParameterGroups)
            Dim exceptions As New List(Of Exception)
            Dim pgStubs As New List(Of ParameterGroupStub)
            Dim saveResult As SaveResult(Of ParameterGroupStub, ParameterGroupFullDTO)
            Dim count = aNewParameterGroups.Count
            ' Items are paired by index, so aOldParameterGroups(i) must be the earlier state of
            ' aNewParameterGroups(i). The old list also needs at least as many items as the new
            ' one.
            For i As Integer = 0 To count - 1
                Try
                    Dim pg = Session.Context.RndvScPg.FindFast(Session.Context, aNewParameterGroups(i).SampleId, aNewParameterGroups(i).ParameterGroup, aNewParameterGroups(i).ParameterGroupNode)
                    ' The comparison covers item i only, so only a group that differs from its old
                    ' version gets a stub.
                    If (CompareObjectsUtils.GetObjectComparer(GetType(ParameterGroupFullDTO)).Compare(aNewParameterGroups(i), aOldParameterGroups(i))).Differences.Any Then
                        ' The stub is filled from the new DTO and flagged for update. It is saved
                        ' in one batch after the loop rather than immediately.
                        Dim lParameterGroupStub As New ParameterGroupStub
                        CustomMapper.Map(aNewParameterGroups(i), lParameterGroupStub)
                        lParameterGroupStub.ModifyFlag = ModifyFlag.Update
                        pgStubs.Add(lParameterGroupStub)
                    End If
                    Dim newPgDTO = aNewParameterGroups(i)
                    Dim oldPgDTO = aOldParameterGroups(i)

                    'Setting attributes
                    If Not ((newPgDTO.Attributes Is Nothing) Or (oldPgDTO.Attributes Is Nothing)) Then
                        Attributes.Update(newPgDTO.Attributes.ToList(), oldPgDTO.Attributes.ToList(), pg)
                    End If

                    'Setting Access rights
                    If (newPgDTO.AccessRights Is Nothing) AndAlso (oldPgDTO.AccessRights Is Nothing) Then

                    Else
                        AccessRights.Update(newPgDTO.AccessRights, oldPgDTO.AccessRights, pg)
                    End If

                    'Setting Parameters
                    If ((newPgDTO.Parameters IsNot Nothing) Or (oldPgDTO.Parameters IsNot Nothing)) Then
                        SampleParameters.Update(If(newPgDTO.Parameters, Enumerable.Empty(Of ParameterFullDTO)()).ToList, If(oldPgDTO.Parameters, Enumerable.Empty(Of ParameterFullDTO)()).ToList)
                    End If


                Catch ex As AggregateException
                    exceptions.AddRange(ex.InnerExceptions)
                End Try
            Next

            ' Save runs even if some groups raised errors, so the stubs that were built are still
            ' persisted before the errors are reported.
            saveResult = Save(pgStubs)
            If exceptions.Any Then
                ' Duplicate messages are removed, and each remaining one ends with a newline. Two
                ' groups failing with the same message therefore produce a single line.
                Dim errorString = ""
                For Each errorMessage As String In (From exception In exceptions
                                                    Select exception.Message).Distinct()
                    errorString = errorString & errorMessage & vbNewLine
                Next
                Throw New BusinessException(errorString)
            End If

            If Not saveResult.IsCompletelySaved OrElse exceptions.Any Then
                ' Each unsaved stub contributes the BusinessException from its error container to
                ' the thrown AggregateException.
                exceptions.AddRange(From lParameterStub In saveResult.UnsavedItems Select lParameterStub.ErrorContainer.BusinessException)
                Throw New AggregateException(exceptions)
            End If

        End Sub

        ''' <summary>
        ''' Cancel parameter group and all contained parameters
        ''' </summary>
        ''' <param name="aParameterGroup">Parameter group to cancel</param>
        Public Sub Cancel(aParameterGroup As ParameterGroupFullDTO) Implements ISampleParameterGroups.Cancel
            Dim lStatusModifier As New StatusModifier(Session)
            ' One client-time-zone timestamp is used for both time arguments, so the two values
            ' recorded for the cancellation are identical.
            Dim lNowOffset As DateTimeOffset = TimeZone.ClientTimeZoneNow
            lStatusModifier.Cancel(aParameterGroup, lNowOffset, lNowOffset)

            Dim exceptions As New List(Of Exception)()
            ' Every parameter is attempted even after a failure. All errors are rethrown together
            ' afterwards, while the group itself has already been cancelled.
            For Each parameterDto In aParameterGroup.Parameters
                Try
                    SampleParameters.Cancel(parameterDto)
                Catch ex As Exception
                    exceptions.Add(ex)
                End Try
            Next
            If exceptions.Count > 0 Then
                Throw New AggregateException(exceptions)
            End If
        End Sub

        ''' <summary>
        ''' The method to construct <see cref="ParameterGroupStub"/> from <see cref="MixedParameterGroupDTO"/>
        ''' </summary>
        ''' <param name="aUvsc">The uvsc used to fetch data for <see cref="ParameterGroupStub"/></param>
        ''' <param name="aMixedParameterGroup">The <see cref="MixedParameterGroupDTO"/></param>
        ''' <returns>The constructed <see cref="ParameterGroupStub"/></returns>
        Friend Function GetParameterGroupStub(aUvsc As SampleSequenceRecord, aMixedParameterGroup As MixedParameterGroupDTO) As ParameterGroupStub
            Dim lParameterGroupStub As ParameterGroupStub
            ' Exactly one of three ways of building the stub is chosen. A non-definition DTO
            ' reuses the existing group, and a definition confirmed for assignment is built from
            ' the parameter profile. Any other definition, including ConfirmAssign not being True,
            ' is governed by assignment frequency.
            If Not aMixedParameterGroup.IsDefinition Then
                Log.InfoFormat("Mixed parameter group dto with Username: SC = '{0}', PG = '{1}', PGNODE = '{2}' is not definition, fetch existing parameter stub and set mixed parameter dtos.", aMixedParameterGroup.Sample, aMixedParameterGroup.ParameterGroup, aMixedParameterGroup.ParameterGroupNode)
                lParameterGroupStub = GetExistingParameterGroupStub(aMixedParameterGroup)
            ElseIf aMixedParameterGroup.ConfirmAssign = NullableBool.True Then
                Log.InfoFormat("Mixed parameter group dto with Username: SC = '{0}', PG = '{1}', PGNODE = '{2}' will be manually assigned", aMixedParameterGroup.Sample, aMixedParameterGroup.ParameterGroup, aMixedParameterGroup.ParameterGroupNode)
                lParameterGroupStub = GetParameterGroupStubFromParameterProfile(aMixedParameterGroup, aUvsc)
            Else
                Log.InfoFormat("Mixed parameter group dto with Username: SC = '{0}', PG = '{1}', PGNODE = '{2}' will have assignment based on assignment frequency.", aMixedParameterGroup.Sample, aMixedParameterGroup.ParameterGroup, aMixedParameterGroup.ParameterGroupNode)
                lParameterGroupStub = GetParameterGroupStubWithAssignmentFrequency(aUvsc, aMixedParameterGroup)
            End If
            Return lParameterGroupStub
        End Function

    End Class
End Namespace
