' Chooses the parameter node that a method cell output's value is saved to, and writes it into
' SaveParameterNode. The current node is kept when only the node differs. Otherwise an existing
' node of the save parameter is looked up, first among tracked entities and then in the database,
' with node 0 as the fallback.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Sample
    Partial Public Class SampleMethodCellOutputPropagation
        Inherits BusinessObject

        ''' <summary>
        ''' aNumberOfValues matters only for the Improved save type: with more than one value and a
        ''' changed target, SaveParameterNode is left untouched.
        ''' </summary>
        Private Sub GetParameterNode(aMethodCellOutput As MethodCellOutputStub, aNumberOfValues As Decimal)
            'set if the variation only changed the node and the output is a parameter
            If aMethodCellOutput.SaveType <> SaveType.Attribute AndAlso aMethodCellOutput.SaveType <> SaveType.Undefined Then
                If aMethodCellOutput.SaveParameterGroup = aMethodCellOutput.ParameterGroup AndAlso
                    aMethodCellOutput.SaveParameterGroupNode = aMethodCellOutput.ParameterGroupNode AndAlso
                    aMethodCellOutput.SaveParameter = aMethodCellOutput.Parameter Then
                    aMethodCellOutput.SaveParameterNode = aMethodCellOutput.ParameterNode
                ElseIf aNumberOfValues = 1 OrElse aMethodCellOutput.SaveType <> SaveType.Improved Then 'multiple values for an improved type do not overwrite
                    'set if variated parameters already saved
                    'current parameter

                    Dim lRefParameterNodes As List(Of Decimal)
                    Dim lParameterNodes As List(Of Decimal)
                    Dim lSameNode As Boolean = False

                    ' Distance from the current node is only meaningful when the save parameter
                    ' sits under the same group and group node.
                    If aMethodCellOutput.SaveParameterGroup = aMethodCellOutput.ParameterGroup AndAlso
                        aMethodCellOutput.SaveParameterGroupNode = aMethodCellOutput.ParameterGroupNode Then
                        lSameNode = True
                    End If

                    ' Local also holds entities that were added but not yet saved. With lSameNode,
                    ' the nearest node wins and ties go to the lower node: for current node 3 and
                    ' nodes 2, 4 and 6, the distances are 1, 1 and 3, so 2 is chosen. Without it,
                    ' every distance is 0 and the lowest node is taken.
                    lRefParameterNodes = (From lPa As RndvScPa In Session.Context.RndvScPa.Local
                                          Where lPa.SC = aMethodCellOutput.SampleId AndAlso lPa.PG = aMethodCellOutput.SaveParameterGroup AndAlso lPa.PGNODE = aMethodCellOutput.SaveParameterGroupNode AndAlso lPa.PA = aMethodCellOutput.SaveParameter
                                          Order By Math.Abs(lPa.PANODE - If(lSameNode, aMethodCellOutput.ParameterNode.Value, lPa.PANODE)), lPa.PANODE
                                          ).Select(Function(lPa) lPa.PANODE).ToList
                    If lRefParameterNodes.Any Then
                        aMethodCellOutput.SaveParameterNode = lRefParameterNodes.First
                    Else
                        'current parameter
                        lParameterNodes = (From lPa As RndvScPa In Session.Context.RndvScPa
                                           Where lPa.SC = aMethodCellOutput.SampleId AndAlso lPa.PG = aMethodCellOutput.SaveParameterGroup AndAlso lPa.PGNODE = aMethodCellOutput.SaveParameterGroupNode AndAlso lPa.PA = aMethodCellOutput.SaveParameter
                                           Order By Math.Abs(lPa.PANODE - If(lSameNode, aMethodCellOutput.ParameterNode.Value, lPa.PANODE)), lPa.PANODE
                                           ).Select(Function(lPa) lPa.PANODE).ToList
                        ' The same filter and ordering run against the database, but only when no
                        ' tracked entity matched.
                        If lParameterNodes.Any Then
                            aMethodCellOutput.SaveParameterNode = lParameterNodes.First
                        Else
                            'new parameter
                            If aMethodCellOutput.SaveType <> SaveType.WYSIWYG AndAlso
                                CInt(aMethodCellOutput.CreateNew) < 2 Then

                                ' For WYSIWYG, or a CreateNew value of 2 or more,
                                ' SaveParameterNode keeps its previous value.
                                aMethodCellOutput.SaveParameterNode = 0
                            End If
                        End If
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
