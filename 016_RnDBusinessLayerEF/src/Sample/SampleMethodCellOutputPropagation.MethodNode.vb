Imports System.Collections.Generic
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports System.Data.Entity
Imports PostSharp.Extensibility
Imports PostSharp.Reflection
Imports PostSharp.Aspects
Imports PostSharp.Serialization
Imports RnD.BusinessLayer.EF.Base
Imports RnD.ProfilingAspect
Imports RnD.TransactionAspect

Namespace Sample
    Partial Public Class SampleMethodCellOutputPropagation
        Inherits RnD.BusinessLayer.EF.Base.BusinessObject

        ''' <summary>
        ''' gets the first method node by ascending order method node
        ''' </summary>
        Private Sub GetMethodNode(ByVal aMethodCellOutput As MethodCellOutputStub,
                                  ByVal aNrOfValues As Decimal)
            ' The four restore types listed here leave SaveMethodNode untouched, so whatever value
            ' the caller set is kept.
            If Not aMethodCellOutput.SaveType = SaveType.RestoreCellDependency _
                AndAlso Not aMethodCellOutput.SaveType = SaveType.RestoreCellType _
                AndAlso Not aMethodCellOutput.SaveType = SaveType.RestoreCellSampleMultiparameter _
                AndAlso Not aMethodCellOutput.SaveType = SaveType.RestoreMultiparameterSampleCell Then
                'check if it exists in the mode, if not, find by ascending order method node
                If aMethodCellOutput.SaveParameterGroup = aMethodCellOutput.ParameterGroup AndAlso
                        aMethodCellOutput.SaveParameterGroupNode = aMethodCellOutput.ParameterGroupNode AndAlso
                        aMethodCellOutput.SaveMethod = aMethodCellOutput.Method Then

                    ' Same group, group node and method means the current method node is reused.
                    ' The within-parameter-group restore types reach the search below only when
                    ' aNrOfValues is 1; otherwise SaveMethodNode is left unchanged.
                    aMethodCellOutput.SaveMethodNode = aMethodCellOutput.MethodNode
                ElseIf aNrOfValues = 1 OrElse
                        (Not aMethodCellOutput.SaveType = SaveType.RestoreCellDependencyWithinParameterGroup AndAlso
                        Not aMethodCellOutput.SaveType = SaveType.RestoreCellTypeWithinParamGroup) Then
                    'use only method from existing method node, change current method node
                    Dim lParameterNodeFound As Boolean = False
                    ' A full parameter match switches the sort key to each row's MENODE distance
                    ' from the current MethodNode instead of its PANODE distance from its MENODE.
                    If aMethodCellOutput.SaveParameterGroup = aMethodCellOutput.ParameterGroup AndAlso
                        aMethodCellOutput.SaveParameterGroupNode = aMethodCellOutput.ParameterGroupNode AndAlso
                        aMethodCellOutput.SaveParameter = aMethodCellOutput.Parameter AndAlso
                        aMethodCellOutput.SaveParameterNode = aMethodCellOutput.ParameterNode Then

                        lParameterNodeFound = True
                    End If


                    'ordering by abs difference and then ordering by ascending order method node
                    Dim lOrderByParameterNodeDifference = Me.Session.Context.RndvScMe.Local _
                                                                         .Where(Function(lMe) lMe.SC = aMethodCellOutput.SampleId _
                                                                             AndAlso lMe.PG = aMethodCellOutput.SaveParameterGroup _
                                                                             AndAlso lMe.PGNODE = aMethodCellOutput.SaveParameterGroupNode _
                                                                             AndAlso lMe.PA = aMethodCellOutput.SaveParameter _
                                                                             AndAlso lMe.PANODE = aMethodCellOutput.SaveParameterNode _
                                                                             AndAlso lMe.ME = aMethodCellOutput.SaveMethod) _
                                                                         .OrderBy(Function(lMe) If(lParameterNodeFound, Math.Abs(lMe.MENODE - aMethodCellOutput.MethodNode.Value), Math.Abs(lMe.PANODE - lMe.MENODE))) _
                                                                         .ThenBy(Function(lMe) lMe.MENODE)
                    ' Local covers only entries the context already tracks, including ones added
                    ' but not yet saved.
                    Dim lFoundMeNode As List(Of Decimal) =
                        (From lMe As RndvScMe In lOrderByParameterNodeDifference
                        Select lMe.MENODE).ToList()

                    ' With the parameter matched, the MENODE nearest the current MethodNode wins,
                    ' the lower one on a tie. Otherwise, for
                    ' PANODE 2 and MENODE 1, 2 and 4, the distances are 1, 0 and 2, so 2 is
                    ' chosen.
                    If lFoundMeNode.Any Then 'use existing method node with min parameter node difference
                        aMethodCellOutput.SaveMethodNode = lFoundMeNode.First
                    Else 'not found in the local entries, look up the database
                        'order by abs difference and method node and use first element
                        Dim lFoundMeNodeElement As List(Of Decimal) =
                            (From lMe As RndvScMe In Me.Session.Context.RndvScMe
                            Where lMe.SC = aMethodCellOutput.SampleId _
                                AndAlso lMe.PG = aMethodCellOutput.SaveParameterGroup _
                                AndAlso lMe.PGNODE = aMethodCellOutput.SaveParameterGroupNode _
                                AndAlso lMe.PA = aMethodCellOutput.SaveParameter _
                                AndAlso lMe.PANODE = aMethodCellOutput.SaveParameterNode _
                                AndAlso lMe.ME = aMethodCellOutput.SaveMethod
                            Order By If(lParameterNodeFound, Math.Abs(lMe.MENODE - aMethodCellOutput.MethodNode.Value), Math.Abs(lMe.PANODE - lMe.MENODE)), lMe.MENODE
                            Select lMe.MENODE).ToList()

                        ' The database query applies the same filter and ordering as the local
                        ' lookup.
                        If lFoundMeNodeElement.Any Then
                            ' If nothing is found and neither case applies, SaveMethodNode keeps
                            ' its prior value.
                            aMethodCellOutput.SaveMethodNode = lFoundMeNodeElement.First
                        ElseIf aMethodCellOutput.SaveType = SaveType.RestoreCellDependencyWithinMultiParameter AndAlso
                                 Not CInt(aMethodCellOutput.CreateNew) > 0 Then
                            'for usage of cell in other multi-parameter stored in different parameter groups, assign therefore the single-parameter method value
                            aMethodCellOutput.SaveMethodNode = Decimal.Zero
                        End If
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
