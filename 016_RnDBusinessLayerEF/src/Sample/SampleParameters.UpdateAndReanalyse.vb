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
        ''' Pairs new and old entries by index, so aOldParameters must hold at least as many items,
        ''' in the same order. Errors are collected per parameter and thrown together after the
        ''' save, so one bad parameter does not stop the others.
        ''' </summary>
        Friend Sub Update(aNewParameters As List(Of ParameterFullDTO), aOldParameters As List(Of ParameterFullDTO)) Implements ISampleParameters.Update

            Dim aCount As Integer = aNewParameters.Count
            Dim aParameterStubs = New List(Of ParameterStub)()
            Dim aExceptions = New List(Of Exception)()
            For i = 0 To aCount - 1
                Dim aNewParameter As ParameterFullDTO = aNewParameters(i)
                Dim aOldParameter As ParameterFullDTO = aOldParameters(i)
                Dim aDifferences As IEnumerable(Of Difference) = CompareObjectsUtils.GetObjectComparer().Compare(aNewParameter, aOldParameter).Differences
                If (aDifferences.Any()) Then
                    Dim aInitialScPa = Session.Context.RndvScPa.FindFast(Session.Context, aNewParameter.SampleId, aNewParameter.ParameterGroup, aNewParameter.ParameterGroupNode, aNewParameter.Parameter, aNewParameter.ParameterNode)
                    'save attributes
                    If (aNewParameter.Attributes IsNot Nothing AndAlso aOldParameter.Attributes IsNot Nothing) Then
                        Attributes.Update(aNewParameter.Attributes.ToList(), If(aOldParameter.Attributes Is Nothing, New List(Of AttributeDTO)(), aOldParameter.Attributes.ToList()), aInitialScPa)
                    End If
                    'save access rights
                    If (aNewParameter.AccessRights IsNot Nothing AndAlso aOldParameter.AccessRights IsNot Nothing) Then
                        SampleParameterAccessRights.Update(aNewParameter.AccessRights, aOldParameter.AccessRights, aInitialScPa)
                    End If
                    'update specifications
                    If (aNewParameter.AllSpecs IsNot Nothing AndAlso aOldParameter.AllSpecs IsNot Nothing) Then
                        SampleParameterSpecs.AddOrUpdate(aNewParameter.AllSpecs, aOldParameter.AllSpecs)
                    End If
                    'save methods
                    Try
                        ' Only AggregateException is collected here. Any other exception type
                        ' leaves the loop at once and nothing is saved.
                        Methods.Update(If(aNewParameter.Methods Is Nothing, New List(Of MethodFullDTO), aNewParameter.Methods.ToList()), If(aOldParameter.Methods Is Nothing, New List(Of MethodFullDTO), aOldParameter.Methods.ToList()))
                    Catch ex As AggregateException
                        aExceptions.AddRange(ex.InnerExceptions)
                    End Try
                    'check if an uncorrection is needed
                    If (aInitialScPa.EXEC_END_DATE.HasValue AndAlso aInitialScPa.VALUE_F.HasValue AndAlso aInitialScPa.VALUE_F <> aNewParameter.ValueF) Then
                        aExceptions.Add(New BusinessException("Parameter has already an execution end date filled in!"))
                    End If

                    ' The type-specific comparer decides which fields go into the modified header,
                    ' so only changed fields are sent to the save.
                    Dim aComparisonResult As ComparisonResult = CompareObjectsUtils.GetObjectComparer(GetType(ParameterFullDTO)).Compare(aNewParameter, aOldParameter)
                    If (Not aComparisonResult.AreEqual) Then
                        Dim aModifiedParameter As ParameterHeaderDTO = GetModifiedParameter(aNewParameter, aComparisonResult)
                        Dim aParameterStub = New ParameterStub()
                        CustomMapper.Map(aModifiedParameter, aParameterStub)
                        aParameterStub.ModifyFlag = ModifyFlag.Update
                        aParameterStubs.Add(aParameterStub)
                    End If
                End If
            Next
            'save parameters
            Dim aSaveResult = Save(aParameterStubs)
            ' The save runs even when earlier errors were collected, and those errors are thrown
            ' along with the unsaved items.
            If (Not aSaveResult.IsCompletelySaved OrElse aExceptions.Any()) Then
                'collect save exceptions
                aExceptions.AddRange(aSaveResult.UnsavedItems.[Select](Function(lParameterStub) lParameterStub.ErrorContainer.BusinessException))
                'throw save exception
                Throw New AggregateException(aExceptions)
            End If
        End Sub


        ''' <summary>
        ''' The parameter is cancelled first, with one timestamp for both dates. Each method is then
        ''' cancelled on its own, so one failure does not skip the rest. Methods must not be
        ''' Nothing.
        ''' </summary>
        Public Sub Cancel(aParameterFullDto As ParameterFullDTO) Implements ISampleParameters.Cancel
            Dim aStatusModifier = New StatusModifier(Session)
            Dim aNow As DateTimeOffset = TimeZone.ClientTimeZoneNow()
            aStatusModifier.Cancel(aParameterFullDto, aNow, aNow)
            Dim aExceptions = New List(Of Exception)()
            For Each aMethodDto In aParameterFullDto.Methods
                Try
                    Methods.Cancel(aMethodDto)
                Catch ex As Exception
                    aExceptions.Add(ex)
                End Try
            Next
            If (aExceptions.Count > 0) Then
                Throw New AggregateException(aExceptions)
            End If
        End Sub

        ''' <summary>
        ''' Whether a test plan item of the sample is due, its assignment frequency evaluated with the
        ''' sample (read lazily) as the context, like a parameter group's.
        ''' </summary>
        Public Function GetAssignmentResult(aSampleId As Decimal, aParameter As Global.RnD.Common.Interfaces.ITestPlanItem, aEntity As Global.RnD.Common.AssignmentFrequency.IHasAssignmentFrequency, aReferenceDate As DateTimeOffset?) As Boolean Implements ISampleParameters.GetAssignmentResult
            Using lFrequencyContext = New AssignmentFrequency.CustomAssignmentFrequencyContext(Of SampleFullDTO, SampleFullDTO, Global.RnD.Model.ISample)(Session, True)
                lFrequencyContext.SetMapper(Sub(src, dst) Mapper.Map(src, dst)).SetContextSourceObject(Sample.GetLazy(aSampleId, True))
                Return AssignmentFrequencyProp.GetAssignmentResult(aEntity, ObjectType.Sample, aReferenceDate, lFrequencyContext.ContextResolver, True)
            End Using
        End Function

        Friend Function ReanalyseParameter(aParameterStub As ParameterStub, aTransitionNumber As Decimal, aMethodReanalysis As Boolean) As ParameterStub
            Dim aScPa = Session.Context.RndvScPa.FindFast(Session.Context, aParameterStub.SampleId, aParameterStub.ParameterGroup, aParameterStub.ParameterGroupNode, aParameterStub.Parameter, aParameterStub.ParameterNode)
            If (aScPa Is Nothing) Then
                Throw New BusinessException(GetTranslatedException("NoParameter"))
            End If
            ' A missing counter counts as 0, so the first reanalysis becomes 1.
            Dim aReanalysis = If(aScPa.REANALYSIS, 0) + 1
            Dim aEventType = EventType.ParameterReanalysis
            If (Not aMethodReanalysis) Then
                aEventType = EventType.ReanalyseOnTransition
                ' On a transition the counter may jump to the highest method reanalysis, e.g.
                ' parameter 2 gives 3, but methods at 5 give 5. With no methods, Max yields
                ' Nothing and the counter stays at 3.
                Dim aMaxReanalysisValue = (From lMe In Session.Context.RndvScMe Where lMe.SC = aScPa.SC AndAlso lMe.PG = aScPa.PG AndAlso lMe.PGNODE = aScPa.PGNODE AndAlso lMe.PA = aScPa.PA AndAlso lMe.PANODE = aScPa.PANODE Select lMe.REANALYSIS).Max()
                If (aMaxReanalysisValue.HasValue AndAlso aMaxReanalysisValue > aReanalysis) Then
                    aReanalysis = aMaxReanalysisValue.Value
                End If
            End If
            'create reanalyze event
            InsertEvent(aScPa, aEventType, New CustomKeyValuePair(Of String, Object)("OLD_REANALYSIS", aScPa.REANALYSIS), New CustomKeyValuePair(Of String, Object)("NEW_REANALYSIS", aReanalysis), New CustomKeyValuePair(Of String, Object)("TR_NO", aTransitionNumber), New CustomKeyValuePair(Of String, Object)("SS_FROM", aScPa.SS), New CustomKeyValuePair(Of String, Object)("LC_SS_FROM", aScPa.SS), New CustomKeyValuePair(Of String, Object)("PP_VERSION", aScPa.PR_VERSION))
            'save old values
            Dim aRnDvScPaSpa = aScPa.RndvScPaSpa
            Dim aRnDvScPaSpb = aScPa.RndvScPaSpb
            Dim aRnDvScPaSpc = aScPa.RndvScPaSpc
            ' Archived spec rows carry the old round number, with Nothing counted as 0, so they
            ' stay tied to the results they belonged to.
            Dim aOldReanlaysis = If(aScPa.REANALYSIS, 0)
            If (aRnDvScPaSpa IsNot Nothing) Then
                Dim aRnDvRScPaSpa = Mapper.Map(Of RndvRScPaSpa)(aRnDvScPaSpa)
                aRnDvRScPaSpa.REANALYSIS = aOldReanlaysis
                Session.Context.RndvRScPaSpa.AddFast(Session.Context, aRnDvRScPaSpa)
            End If
            If (aRnDvScPaSpb IsNot Nothing) Then
                Dim aRnDvRScPaSpb = Mapper.Map(Of RndvRScPaSpb)(aRnDvScPaSpb)
                aRnDvRScPaSpb.REANALYSIS = aOldReanlaysis
                Session.Context.RndvRScPaSpb.AddFast(Session.Context, aRnDvRScPaSpb)
            End If
            If (aRnDvScPaSpc IsNot Nothing) Then
                Dim aRnDvRScPaSpc = Mapper.Map(Of RndvRScPaSpc)(aRnDvScPaSpc)
                aRnDvRScPaSpc.REANALYSIS = aOldReanlaysis
                Session.Context.RndvRScPaSpc.AddFast(Session.Context, aRnDvRScPaSpc)
            End If
            ' This archive copy must be taken before the fields below are cleared, or it would
            ' hold the reset values instead of the old results.
            Dim aRnDvRScPa = Mapper.Map(Of RndvRScPa)(aScPa)
            Session.Context.RndvRScPa.AddFast(Session.Context, aRnDvRScPa)
            'allow the parameter to be modified
            aScPa.ALLOW_MODIFY = AllowModify.Yes
            'set parameter's value to null
            aScPa.VALUE_F = Nothing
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
            aScPa.WHAT = aEventType.GetDescription()
            Dim aNewParameterStub = New ParameterStub()
            ' The stub is mapped before REANALYSIS is raised, so its Reanalysis is set separately
            ' below.
            CustomMapper.Map(aScPa, aNewParameterStub)
            aScPa.REANALYSIS = aReanalysis
            aNewParameterStub.Reanalysis = aReanalysis
            If (aMethodReanalysis) Then
                For Each aScMe In aScPa.RndvScMes
                    Dim aMethodFullDto = New MethodFullDTO()
                    CustomMapper.Map(aScMe, aMethodFullDto)
                    Methods.ReanalyseMethod(aMethodFullDto)
                Next
            End If
            ' Runs after the values are reset, so cells fed by this parameter are cleared.
            MethodCells.ClearWhereUsedAsInput(aNewParameterStub)
            Return aNewParameterStub
        End Function

        ''' <summary>
        ''' An authorization failure is returned in the ErrorContainer rather than thrown. Passing
        ''' False selects the ReanalyseOnTransition event with transition number 0.
        ''' </summary>
        Friend Function ReanalyseParameterFromDetails(aParameter As ParameterStub) As ParameterStub
            Dim aObjectAuthorization = Session.Authorizer.GetParameterAuthorization(aParameter, False)
            If (Not aObjectAuthorization.IsAuthorized) Then
                aParameter.ErrorContainer = New ErrorContainer(aObjectAuthorization.AuthorizationResultMessage, aObjectAuthorization.AuthorizationResult)
                Return aParameter
            End If
            Return ReanalyseParameter(aParameter, 0, False)
        End Function

#End Region

    End Class

End Namespace
