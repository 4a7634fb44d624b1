' Applies edits, cancellation, assignment checks and reanalysis to a sample's parameters, whose
' rows live in Session.Context.RndvScPa. Update walks paired new and old DTO lists and passes
' changed attributes, access rights, specs and methods to sibling helpers. It then saves all
' changed parameter headers in one Save call and reports every collected failure as a single
' AggregateException. ReanalyseParameter copies the current row and its spec rows into the
' RndvRScPa history sets, then clears the results and raises the reanalysis counter.
' ReanalyseParameterFromDetails runs an authorization check before ReanalyseParameter.
#Region "Imports"

Imports System.Data.Entity
Imports AutoMapper
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Utilities
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Model.EF

#End Region

Namespace Sample

    Partial Public Class SampleParameters
        Inherits SavableBusinessObject(Of ParameterStubBase, ParameterStub, ParameterFullDTO)
        Implements ISampleParameters

#Region "methods"

        ''' <summary>
        ''' Pairs the two lists by index, so aOldParameters must be in the same order and at least
        ''' as long as aNewParameters. Failures are gathered rather than thrown at once, so later
        ''' parameters are still processed and the save still runs.
        ''' </summary>
        Friend Sub Update(aNewParameters As List(Of ParameterFullDTO), aOldParameters As List(Of ParameterFullDTO)) Implements ISampleParameters.Update

            Dim lCount As Integer = aNewParameters.Count
            Dim lParameterStubs = New List(Of ParameterStub)()
            Dim lExceptions = New List(Of Exception)()
            For i = 0 To lCount - 1
                Dim lNewParameter As ParameterFullDTO = aNewParameters(i)
                Dim lOldParameter As ParameterFullDTO = aOldParameters(i)
                ' A parameter with no differences is skipped entirely: no child updates and no
                ' stub for the save.
                Dim lDifferences As IEnumerable(Of Difference) = CompareObjectsUtils.GetObjectComparer().Compare(lNewParameter, lOldParameter).Differences
                If (lDifferences.Any()) Then
                    ' The stored row is looked up by its five-part key. It is passed to the
                    ' attribute and access-right helpers and checked below for an execution end
                    ' date.
                    Dim lInitialScPa = Session.Context.RndvScPa.FindFast(Session.Context, lNewParameter.SampleId, lNewParameter.ParameterGroup, lNewParameter.ParameterGroupNode, lNewParameter.Parameter, lNewParameter.ParameterNode)
                    'save attributes
                    If (lNewParameter.Attributes IsNot Nothing AndAlso lOldParameter.Attributes IsNot Nothing) Then
                        ' Runs only when both attribute lists are present.
                        Attributes.Update(lNewParameter.Attributes.ToList(), If(lOldParameter.Attributes Is Nothing, New List(Of AttributeDTO)(), lOldParameter.Attributes.ToList()), lInitialScPa)
                    End If
                    'save access rights
                    If (lNewParameter.AccessRights IsNot Nothing AndAlso lOldParameter.AccessRights IsNot Nothing) Then
                        SampleParameterAccessRights.Update(lNewParameter.AccessRights, lOldParameter.AccessRights, lInitialScPa)
                    End If
                    'update specifications
                    If (lNewParameter.AllSpecs IsNot Nothing AndAlso lOldParameter.AllSpecs IsNot Nothing) Then
                        ' Specs, like access rights above, are passed on only when both sides are
                        ' non-null.
                        SampleParameterSpecs.AddOrUpdate(lNewParameter.AllSpecs, lOldParameter.AllSpecs)
                    End If
                    'save methods
                    Try
                        ' Missing method lists become empty lists, so Methods.Update always gets
                        ' two lists. Its aggregated inner exceptions are kept and rethrown with
                        ' the rest at the end.
                        Methods.Update(If(lNewParameter.Methods Is Nothing, New List(Of MethodFullDTO), lNewParameter.Methods.ToList()), If(lOldParameter.Methods Is Nothing, New List(Of MethodFullDTO), lOldParameter.Methods.ToList()))
                    Catch ex As AggregateException
                        lExceptions.AddRange(ex.InnerExceptions)
                    End Try
                    'check if an uncorrection is needed
                    If (lInitialScPa.EXEC_END_DATE.HasValue AndAlso lInitialScPa.VALUE_F.HasValue AndAlso lInitialScPa.VALUE_F <> lNewParameter.ValueF) Then
                        lExceptions.Add(New BusinessException("Parameter has already an execution end date filled in!"))
                    End If

                    ' This comparer is built for the ParameterFullDTO type. Its result feeds
                    ' GetModifiedParameter, so only the reported changes reach the header stub.
                    Dim lComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(ParameterFullDTO)).Compare(lNewParameter, lOldParameter)
                    If (Not lComparisonResult.AreEqual) Then
                        Dim lModifiedParameter As ParameterHeaderDTO = GetModifiedParameter(lNewParameter, lComparisonResult)
                        Dim aParameterStub = New ParameterStub()
                        CustomMapper.Map(lModifiedParameter, aParameterStub)
                        ' Marks the stub for the Save call below as an update rather than an
                        ' insert.
                        aParameterStub.ModifyFlag = ModifyFlag.Update
                        lParameterStubs.Add(aParameterStub)
                    End If
                End If
            Next
            'save parameters
            Dim lSaveResult = Save(lParameterStubs)
            ' Save runs before this check, so rows that did save stay saved even when other
            ' failures are thrown. Each unsaved stub adds its BusinessException to the list.
            If (Not lSaveResult.IsCompletelySaved OrElse lExceptions.Any()) Then
                'collect save exceptions
                lExceptions.AddRange(lSaveResult.UnsavedItems.[Select](Function(lParameterStub) lParameterStub.ErrorContainer.BusinessException))
                'throw save exception
                Throw New AggregateException(lExceptions)
            End If
        End Sub


        ''' <summary>
        ''' The parameter is cancelled first, with the same timestamp passed twice. An exception
        ''' there stops the method before any method is touched.
        ''' </summary>
        Public Sub Cancel(aParameterFullDto As ParameterFullDTO) Implements ISampleParameters.Cancel
            Dim lStatusModifier = New StatusModifier(Session)
            Dim lNow As DateTimeOffset = TimeZone.ClientTimeZoneNow()
            lStatusModifier.Cancel(aParameterFullDto, lNow, lNow)
            Dim lExceptions = New List(Of Exception)()
            ' Each method is cancelled separately, so one failure does not stop the others. All
            ' failures are thrown together afterwards.
            For Each lMethodDto In aParameterFullDto.Methods
                Try
                    Methods.Cancel(lMethodDto)
                Catch ex As Exception
                    lExceptions.Add(ex)
                End Try
            Next
            If (lExceptions.Count > 0) Then
                Throw New AggregateException(lExceptions)
            End If
        End Sub

        ''' <summary>
        ''' Whether a test plan item of the sample is due, its assignment frequency evaluated with the
        ''' sample (read lazily) as the context, like a parameter group's.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aParameter As Global.RnD.Common.Interfaces.ITestPlanItem, aEntity As Global.RnD.Common.AssignmentFrequency.IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements ISampleParameters.GetAssignmentResult
            ' The context is disposed when evaluation ends, because it is used only for this one
            ' result.
            Using lFrequencyContext = New AssignmentFrequency.CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, Global.RnD.Model.ISample)(Session, True)
                ' Values are copied with AutoMapper. The sample is attached as a lazy object, so
                ' it is read only if the frequency rule needs it.
                lFrequencyContext.SetMapper(Sub(src, dst) Mapper.Map(src, dst)).SetContextSourceObject(Sample.GetLazy(aSampleId, True))
                Return AssignmentFrequencyProp.GetAssignmentResult(aEntity, ObjectType.Sample, aReferenceDate, lFrequencyContext.ContextResolver, True)
            End Using
        End Function

        ''' <summary>
        ''' When aMethodReanalysis is True, this is a method-driven reanalysis and each method is
        ''' reanalysed too. Otherwise it is a transition reanalysis, and the counter is aligned with
        ''' the methods' highest reanalysis value.
        ''' </summary>
        Friend Function ReanalyseParameter(aParameterStub As ParameterStub, aTransitionNumber As Decimal, aMethodReanalysis As Boolean) As ParameterStub
            Dim aScPa = Session.Context.RndvScPa.FindFast(Session.Context, aParameterStub.SampleId, aParameterStub.ParameterGroup, aParameterStub.ParameterGroupNode, aParameterStub.Parameter, aParameterStub.ParameterNode)
            If (aScPa Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("NoParameter"))
            End If
            ' A missing counter counts as 0, so a first reanalysis yields 1. A stored value of 2
            ' yields 3.
            Dim aReanalysis = If(aScPa.REANALYSIS, 0) + 1
            Dim lEventType = EventType.ParameterReanalysis
            If (Not aMethodReanalysis) Then
                lEventType = EventType.ReanalyseOnTransition
                ' Takes the highest REANALYSIS among the methods sharing this parameter's key. For
                ' example, a parameter at 2 whose methods reach 5 ends at 5 instead of 3. When no
                ' method has a value, the incremented number stays.
                Dim lMaxReanalysisValue = (From lMe In Session.Context.RndvScMe Where lMe.SC = aScPa.SC AndAlso lMe.PG = aScPa.PG AndAlso lMe.PGNODE = aScPa.PGNODE AndAlso lMe.PA = aScPa.PA AndAlso lMe.PANODE = aScPa.PANODE Select lMe.REANALYSIS).Max()
                If (lMaxReanalysisValue.HasValue AndAlso lMaxReanalysisValue > aReanalysis) Then
                    aReanalysis = lMaxReanalysisValue.Value
                End If
            End If
            'create reanalyze event
            InsertEvent(aScPa, lEventType, New CustomKeyValuePair(Of String, Object)("OLD_REANALYSIS", aScPa.REANALYSIS), New CustomKeyValuePair(Of String, Object)("NEW_REANALYSIS", aReanalysis), New CustomKeyValuePair(Of String, Object)("TR_NO", aTransitionNumber), New CustomKeyValuePair(Of String, Object)("SS_FROM", aScPa.SS), New CustomKeyValuePair(Of String, Object)("LC_SS_FROM", aScPa.SS), New CustomKeyValuePair(Of String, Object)("PP_VERSION", aScPa.PR_VERSION))
            'save old values
            Dim lRnDvScPaSpa = aScPa.RndvScPaSpa
            ' The three spec rows are optional, and each is copied only when present.
            Dim lRnDvScPaSpb = aScPa.RndvScPaSpb
            Dim lRnDvScPaSpc = aScPa.RndvScPaSpc
            ' The history copies are stamped with the counter as it was before this reanalysis.
            Dim lOldReanlaysis = If(aScPa.REANALYSIS, 0)
            If (lRnDvScPaSpa IsNot Nothing) Then
                Dim lRnDvRScPaSpa = Mapper.Map(Of RndvRScPaSpa)(lRnDvScPaSpa)
                lRnDvRScPaSpa.REANALYSIS = lOldReanlaysis
                Session.Context.RndvRScPaSpa.AddFast(Session.Context, lRnDvRScPaSpa)
            End If
            If (lRnDvScPaSpb IsNot Nothing) Then
                Dim lRnDvRScPaSpb = Mapper.Map(Of RndvRScPaSpb)(lRnDvScPaSpb)
                lRnDvRScPaSpb.REANALYSIS = lOldReanlaysis
                Session.Context.RndvRScPaSpb.AddFast(Session.Context, lRnDvRScPaSpb)
            End If
            If (lRnDvScPaSpc IsNot Nothing) Then
                Dim lRnDvRScPaSpc = Mapper.Map(Of RndvRScPaSpc)(lRnDvScPaSpc)
                lRnDvRScPaSpc.REANALYSIS = lOldReanlaysis
                Session.Context.RndvRScPaSpc.AddFast(Session.Context, lRnDvRScPaSpc)
            End If
            ' Copied before any field is cleared, so the history row keeps the old result and the
            ' old REANALYSIS value.
            Dim lRnDvRScPa = Mapper.Map(Of RndvRScPa)(aScPa)
            Session.Context.RndvRScPa.AddFast(Session.Context, lRnDvRScPa)
            'allow the parameter to be modified
            aScPa.ALLOW_MODIFY = AllowModify.Yes
            'set parameter's value to null
            aScPa.VALUE_F = Nothing
            ' Clears the result, its execution details and every spec, limit and target
            ' validation, so the parameter can be measured again.
            aScPa.VALUE_S = Nothing
            aScPa.EXEC_START_DATE = Nothing
            aScPa.EXEC_END_DATE = Nothing
            aScPa.EXECUTOR = Nothing
            aScPa.MANUALLY_ENTERED = NullableBool.False
            aScPa.VALID_SPECSA = ValidationType.Undefined
            aScPa.VALID_SPECSB = ValidationType.Undefined
            aScPa.VALID_SPECSC = ValidationType.Undefined
            aScPa.VALID_LIMITSA = ValidationType.Undefined
            aScPa.VALID_LIMITSB = ValidationType.Undefined
            aScPa.VALID_LIMITSC = ValidationType.Undefined
            aScPa.VALID_TARGETA = ValidationType.Undefined
            aScPa.VALID_TARGETB = ValidationType.Undefined
            aScPa.VALID_TARGETC = ValidationType.Undefined
            aScPa.PA_CLASS = "0"
            ' Records the triggering event's description on the row.
            aScPa.WHAT = lEventType.GetDescription()
            Dim lNewParameterStub = New ParameterStub()
            ' The stub is mapped before the counter changes, which is why Reanalysis is set on it
            ' separately below.
            CustomMapper.Map(aScPa, lNewParameterStub)
            aScPa.REANALYSIS = aReanalysis
            lNewParameterStub.Reanalysis = aReanalysis
            If (aMethodReanalysis) Then
                ' Each method of the parameter is mapped to a DTO and reanalysed through Methods.
                For Each lScMe In aScPa.RndvScMes
                    Dim lMethodFullDto = New MethodFullDTO()
                    CustomMapper.Map(lScMe, lMethodFullDto)
                    Methods.ReanalyseMethod(lMethodFullDto)
                Next
            End If
            ' Clears cells elsewhere that take this parameter as input, now that its result has
            ' been cleared.
            MethodCells.ClearWhereUsedAsInput(lNewParameterStub)
            Return lNewParameterStub
        End Function

        ''' <summary>
        ''' On an authorization failure, the stub comes back with an ErrorContainer instead of an
        ''' exception, so callers must check it.
        ''' </summary>
        Friend Function ReanalyseParameterFromDetails(aParameter As ParameterStub) As ParameterStub
            Dim lObjectAuthorization = Session.Authorizer.GetParameterAuthorization(aParameter, False)
            If (Not lObjectAuthorization.IsAuthorized) Then
                aParameter.ErrorContainer = New ErrorContainer(lObjectAuthorization.AuthorizationResultMessage, lObjectAuthorization.AuthorizationResult)
                Return aParameter
            End If
            ' Runs as a transition-style reanalysis with transition number 0, so methods are not
            ' reanalysed and the counter follows the methods' maximum.
            Return ReanalyseParameter(aParameter, 0, False)
        End Function

#End Region

    End Class

End Namespace
