' Creates the sample parameter that receives a method cell output's result inside the output's
' target parameter group of the sample. InternalSearchPrVersion resolves a parameter definition
' version from the output's stored versions, or from the parameter profile of the sample's group
' when both are zero. InitandSaveParameter takes such a version and reads the sample's group
' record and its parameters. It stops if the target parameter already exists, otherwise
' initialises a new parameter, optionally fills it with the converted value, and saves it after
' its siblings using GetOrderedParameterStubList. The saved node and reanalysis are then written
' back onto the output stub.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Sample

    Partial Public Class SampleMethodCellOutputPropagation

        Inherits Base.BusinessObject

#Region "Function"

#Region "Private"

        ''' <summary>
        ''' Returns the active parameter version for the output's save parameter, derived from the
        ''' stored definition version or from the parameter profile.
        ''' </summary>
        Private Function InternalSearchPrVersion(aMethodCellOutput As MethodCellOutputStub) As Decimal

            ' Fetch ParameterDefinition version
            Dim lDefinitionVersion As Decimal = aMethodCellOutput.SaveParameterDefinitionVersion

            ' The profile lookup runs only when both stored versions are zero; otherwise the
            ' stored definition version, even zero, goes straight to VersionValidator.
            If _
                lDefinitionVersion = 0 AndAlso
                aMethodCellOutput.SaveParameterProfileVersion = 0 _
                Then

                ' Searches entities already tracked by the context first, so a group added in this
                ' session but not yet saved is still found.
                Dim lPpVersion? = Session.Context.RndvScPg.Local _
                    .Where(Function(lPg) _
                        lPg.SC = aMethodCellOutput.SampleId AndAlso _
                        lPg.PG = aMethodCellOutput.SaveParameterGroup AndAlso _
                        lPg.PGNODE = aMethodCellOutput.SaveParameterGroupNode) _
                    .Select(Function(lPg) _
                        lPg.PP_VERSION _
                    ).FirstOrDefault

                ' Query in sql if version of PP is not in local context
                If Not lPpVersion.HasValue Then

                    ' Falls back to the database; if no row matches here either, lPpVersion stays
                    ' empty.
                    lPpVersion = Session.Context.RndvScPg _
                        .Where(Function(lPg) _
                            lPg.SC = aMethodCellOutput.SampleId AndAlso _
                            lPg.PG = aMethodCellOutput.SaveParameterGroup AndAlso _
                            lPg.PGNODE = aMethodCellOutput.SaveParameterGroupNode) _
                        .Select(Function(lPg) _
                            lPg.PP_VERSION _
                        ).FirstOrDefault

                End If

                ' Select version of Pr in RnD_PP_PR with PP version and given Pr, first by sequence
                Dim lMaxVersionOfParameter? = Session.Context.RndvPpPr _
                    .Where(Function(lPpPr) _
                        lPpPr.PP = aMethodCellOutput.SaveParameterGroup AndAlso _
                        lPpPr.VERSION = lPpVersion AndAlso _
                        lPpPr.PR = aMethodCellOutput.SaveParameter) _
                        .OrderBy(Function(lPpPr) _
                            lPpPr.SEQ) _
                        .Select(Function(lPpPr) _
                            lPpPr.PR_VERSION _
                        ).FirstOrDefault

                ' Example: profile version 2 with rows SEQ 5/PR_VERSION 3 and SEQ 1/PR_VERSION 4
                ' yields 4, the lowest sequence winning; no row yields 0.
                lDefinitionVersion = If(lMaxVersionOfParameter.HasValue, lMaxVersionOfParameter.Value, 0)
            End If

            ' The candidate version is resolved to the active one through VersionValidator, for
            ' both the stored and the looked-up case.
            Return VersionValidator.GetActiveVersion(Of RndvPr)(aMethodCellOutput.SaveParameter, lDefinitionVersion)
        End Function

        ''' <summary>
        ''' Builds the new parameter and saves it with the group's existing parameters;
        ''' aPropagateValue decides whether the output's value is copied into it.
        ''' </summary>
        Private Sub InitandSaveParameter(
            aMethodCellOutput As MethodCellOutputStub,
            aParameterDefinitionVersion As Decimal,
            aPropagateValue As Boolean)

            ' Get SCPA for init of executed Parameter based on SCPG 

            Dim lListOfParameterStub As New List(Of ParameterStub)
            Dim llistexc As List(Of BusinessException)

            ' Loads the sample's parameter group record by sample, group and group node; its
            ' context, keys and profile version seed the new parameter.
            Dim lRecord = Session.Context.RndvScPg.FindFast(Me.Session.Context, aMethodCellOutput.SampleId, aMethodCellOutput.SaveParameterGroup, aMethodCellOutput.SaveParameterGroupNode)

            If lRecord Is Nothing Then
                ' Without the group record there is nothing to attach the parameter to, so a
                ' translated business error is raised.
                Throw New BusinessException(GetTranslatedException("OutputPropagationPG"))
            End If

            Dim lRecordScPaList = lRecord.RndvScPa

            ' Filtering of potential duplicate entries in SCPA
            If lRecordScPaList IsNot Nothing Then
                ' Walks the existing parameters of the group in node order, collecting them for
                ' the save.
                For Each lSCPA In lRecordScPaList.OrderBy(Function(x) x.PANODE)
                    ' Global condition
                    If lSCPA.PG = aMethodCellOutput.SaveParameterGroup AndAlso
                        lSCPA.PGNODE = aMethodCellOutput.SaveParameterGroupNode AndAlso
                        lSCPA.PA = aMethodCellOutput.SaveParameter AndAlso
                        lSCPA.PANODE = aMethodCellOutput.SaveParameterNode _
                        Then

                        ' The target parameter already exists, so the method leaves before any
                        ' save: stubs gathered so far are dropped and the output stub is not
                        ' updated.
                        Return
                    End If

                    Dim lParameterStub = New ParameterStub

                    CustomMapper.Map(lSCPA, lParameterStub)
                    lParameterStub.ModifyFlag = CType(-9, ModifyFlag)

                    lListOfParameterStub.Add(lParameterStub)
                Next
            End If

            ' Base values from which InitParameter builds the new parameter; they combine the
            ' output's target with the group record's context.
            Dim lParameterStubBase = New ParameterStubBase() With {.ModifyFlag = CType(-7, ModifyFlag)}

            lParameterStubBase.SampleId = aMethodCellOutput.SampleId
            lParameterStubBase.ParameterGroup = aMethodCellOutput.SaveParameterGroup
            ' A missing group node becomes 0, the same default GetOrderedParameterStubList uses
            ' when filtering, so the two agree.
            lParameterStubBase.ParameterGroupNode = If(Not aMethodCellOutput.SaveParameterGroupNode.HasValue, 0, aMethodCellOutput.SaveParameterGroupNode.Value)
            lParameterStubBase.Context = If(Not lRecord.CONTEXT.HasValue, 0, lRecord.CONTEXT.Value)
            lParameterStubBase.ContextKey1 = lRecord.CONTEXT_KEY1
            lParameterStubBase.ContextKey2 = lRecord.CONTEXT_KEY2
            lParameterStubBase.ContextKey3 = lRecord.CONTEXT_KEY3
            lParameterStubBase.ContextKey4 = lRecord.CONTEXT_KEY4
            lParameterStubBase.ContextKey5 = lRecord.CONTEXT_KEY5
            lParameterStubBase.ParameterProfileVersion = lRecord.PP_VERSION
            lParameterStubBase.Unit = aMethodCellOutput.Unit
            lParameterStubBase.Format = aMethodCellOutput.Format

            ' Get the new ParameterStub
            Dim lnewParameterStub As ParameterStub = Me.Parameter.InitParameter(lParameterStubBase, aMethodCellOutput.SaveParameter, aParameterDefinitionVersion, Nothing).Single()

            lListOfParameterStub = GetOrderedParameterStubList(lListOfParameterStub, lnewParameterStub, aMethodCellOutput)

            If lListOfParameterStub.Any Then

                If aPropagateValue Then

                    ' Converts the output's value from its own unit and format into the unit and
                    ' format the new parameter was initialised with.
                    Dim lResults As FormattedValueDTO = TransformResult(
                                                       aMethodCellOutput,
                                                       aMethodCellOutput.Unit,
                                                       aMethodCellOutput.Format,
                                                       lnewParameterStub.Unit,
                                                       lnewParameterStub.Format)

                    lnewParameterStub.ValueF = lResults.DecimalValue
                    lnewParameterStub.ValueS = lResults.StringValue

                    ' An existing start date is kept; the end date is always set to the current
                    ' client time.
                    If Not lnewParameterStub.ExecutionStartDate.HasValue Then
                        lnewParameterStub.ExecutionStartDate = TimeZone.ClientTimeZoneNow()
                    End If

                    lnewParameterStub.ExecutionEndDate = TimeZone.ClientTimeZoneNow()

                End If

                TryOverrideFormatAndUnit(lParameterStubBase, aMethodCellOutput.Format, aMethodCellOutput.Unit)

                ' Existing and new parameters are saved in one call, in the order built above.
                Dim lResult = Parameter.Save(lListOfParameterStub)

                llistexc = New List(Of BusinessException)

                ' Any unsaved item fails the whole operation, with every unsaved item's business
                ' exception gathered into one AggregateException.
                If Not lResult.IsCompletelySaved Then
                    llistexc.AddRange(lResult.UnsavedItems.Select(Function(lPaStub) lPaStub.ErrorContainer.BusinessException))
                    Throw New AggregateException(llistexc)
                End If

                ' Hands the node and reanalysis assigned by the save back to the output, so it
                ' points at the parameter just created.
                aMethodCellOutput.SaveParameterNode = lnewParameterStub.ParameterNode
                aMethodCellOutput.SaveReanalysis = lnewParameterStub.Reanalysis

            End If

        End Sub

        ''' <summary>
        ''' The parameters of the output's parameter group node in node order, the new parameter
        ''' last, so the save numbers it after them.
        ''' </summary>
        Private Shared Function GetOrderedParameterStubList(aExistingParameters As List(Of ParameterStub), aNewParameter As ParameterStub, aMethodCellOutput As MethodCellOutputStub) As List(Of ParameterStub)
            ' A missing group node is compared as 0, matching the default given to the base stub.
            Dim lGroupNode = If(aMethodCellOutput.SaveParameterGroupNode, 0D)
            ' Example: existing nodes 3000, 1000 and 2000 in the group come out as 1000, 2000,
            ' 3000, with the new parameter appended after them.
            Dim lResult = aExistingParameters.Where(Function(x) x.ParameterGroup = aMethodCellOutput.SaveParameterGroup AndAlso x.ParameterGroupNode = lGroupNode).
                OrderBy(Function(x) x.ParameterNode).ToList()
            lResult.Add(aNewParameter)
            Return lResult
        End Function

#End Region

#End Region

    End Class

End Namespace
