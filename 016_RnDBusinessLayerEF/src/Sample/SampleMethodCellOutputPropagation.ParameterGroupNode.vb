' Works out the parameter group node that a method cell output is saved under, using the output's
' sample, current node and target save parameter group. When the target group differs from the
' current group, it picks the existing node of that group nearest to the current node. It looks
' first among entities the context already tracks and then in the database. If neither has a
' match, it falls back to zero or leaves the value as it was. Delete-all outputs are not touched.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.EF.Stubs
Imports System.Data.Entity
Imports LorriVio.Logger
Imports RnD.Security
Imports RnD.Security.Permissions
Imports RnD.BusinessLayer.Interfaces.DynamicSearch
Imports RnD.Model.Constants
Imports LorriVio.Transaction.Interfaces
Imports RnD.BusinessLayer.EF.Resources
Imports RnD.BusinessLayer.EF.Helpers
Imports RnD.BusinessLayer.Interfaces.Jobs
Imports RnD.Common.Enums
Imports RnD.Messages.Interfaces
Imports RnD.Messages.Interfaces.IntegrationContracts.Samples.Import.Filters
Imports RnD.Messages.Interfaces.IntegrationContracts
Imports RnD.Common
Imports PostSharp.Patterns.Contracts
Imports RnD.Messages.Interfaces.DbMessageQueue
Imports RnD.Messages.Interfaces.IntegrationContracts.Samples
Imports RnD.Common.Constants
Imports RnD.BusinessLayer.EF.Jobs
Imports RnD.BusinessLayer.EF.Common.DynamicSearch
Imports RnD.Model.EF.Customizations

Namespace Sample
    Partial Public Class SampleMethodCellOutputPropagation
        Inherits BusinessObject

        Private Sub GetParameterGroupNode(aMethodCellOutput As MethodCellOutputStub)

            ' Delete-all outputs keep whatever SaveParameterGroupNode they already hold.
            If aMethodCellOutput.SaveType <> SaveType.DeleteAll Then
                If aMethodCellOutput.SaveParameterGroup <> aMethodCellOutput.ParameterGroup Then
                    ' The Local set includes rows added in this session but not yet saved. Ties in
                    ' distance go to the lower node: with current node 3 and candidates 1 and 5,
                    ' both are 2 away, so node 1 is chosen.
                    Dim lSampleParameterGroupNodes = (From lPg In Session.Context.RndvScPg.Local
                                                    Where lPg.SC = aMethodCellOutput.SampleId AndAlso lPg.PG = aMethodCellOutput.SaveParameterGroup
                                                    Order By Math.Abs(lPg.PGNODE - aMethodCellOutput.ParameterGroupNode.Value), lPg.PGNODE
                                                    Select lPg.PGNODE).ToList

                    If lSampleParameterGroupNodes.Any() Then
                        aMethodCellOutput.SaveParameterGroupNode = lSampleParameterGroupNodes.First
                        Exit Sub
                    End If

                    ' Only reached when nothing is tracked locally, so this queries the database
                    ' with the same nearest-node ordering.
                    lSampleParameterGroupNodes = (From lPg In Session.Context.RndvScPg
                                            Where lPg.SC = aMethodCellOutput.SampleId AndAlso lPg.PG = aMethodCellOutput.SaveParameterGroup
                                            Order By Math.Abs(lPg.PGNODE - aMethodCellOutput.ParameterGroupNode.Value), lPg.PGNODE
                                            Select lPg.PGNODE).ToList

                    If lSampleParameterGroupNodes.Any() Then
                        aMethodCellOutput.SaveParameterGroupNode = lSampleParameterGroupNodes.First
                        Exit Sub
                    End If

                    ' SampleParameterGroupNodes should be defined as it has been created on SampleParameterGroupPropagation (if needed)
                    ' However in the core client soft delete cases some parent entity caches not being reloaded which may result SampleParameterGroupNode not exist.
                    If aMethodCellOutput.SaveParameterGroup = -9D Then
                        aMethodCellOutput.SaveParameterGroupNode = 0D
                        Exit Sub
                    End If

                    ' Deletes, and CreateNew values of 3 or more, leave the previously held
                    ' SaveParameterGroupNode unchanged instead of falling back to zero.
                    If aMethodCellOutput.SaveType = SaveType.Delete OrElse CInt(aMethodCellOutput.CreateNew) >= 3 Then
                        Exit Sub
                    End If

                    aMethodCellOutput.SaveParameterGroupNode = 0D
                Else
                    ' When the group is unchanged, the current node carries over as is.
                    aMethodCellOutput.SaveParameterGroupNode = aMethodCellOutput.ParameterGroupNode
                End If
            End If

        End Sub

    End Class
End Namespace
