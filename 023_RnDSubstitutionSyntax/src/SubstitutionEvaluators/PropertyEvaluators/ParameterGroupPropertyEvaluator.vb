' Resolves property names from substitution templates against a parameter group's data, returning
' the matching value from a ParameterGroupFullDTO. EvaluateObject passes the context, the name,
' the template and the context factory to the inherited GetPropertyValue, together with a map from
' names to lambdas. The map therefore lists every name this evaluator can supply. It is built on
' first use and then kept for the life of the instance. Two entries hand work on to inherited
' helpers: attributes and the indexed parameter list. Every other entry returns one DTO member as
' it is. OrderByChildList gives a numeric sort key for the group's child parameters.
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.Common
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class ParameterGroupPropertyEvaluator : Inherits BasePropertyEvaluator


        ''' <summary>
        ''' The constructor does no work. The property map is not built here but on the first read
        ''' of ParameterGroupPropertyMap, so a new instance costs nothing until it evaluates
        ''' something.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Stays Nothing until the first read of ParameterGroupPropertyMap. Each lambda gets the
        ''' DTO, the template text and the context factory, and returns the value as Object. The
        ''' dictionary uses the default comparer, so keys match only when their spelling and case
        ''' are exact.
        ''' </summary>
        Private _parameterGroupPropertyMap As Dictionary(Of String, Func(Of ParameterGroupFullDTO, String, ISubstitutionContextFactory, Object))
        Private ReadOnly Property ParameterGroupPropertyMap As Dictionary(Of String, Func(Of ParameterGroupFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' Builds the map once, on demand. Later reads find the field set and return the
                ' same dictionary. The lambdas refer to Me, so each instance gets its own map.
                If _parameterGroupPropertyMap Is Nothing Then Me.InitializeParameterGroupPropertyMap()
                Return _parameterGroupPropertyMap
            End Get
        End Property

        ''' <summary>
        ''' Takes the context as Object and names ParameterGroupFullDTO as the type for the
        ''' inherited lookup. The template and factory are passed through unchanged, so the
        ''' Attributes and Parameters entries can use them.
        ''' </summary>
        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            Return Me.GetPropertyValue(Of ParameterGroupFullDTO)(aContext, aPropertyName, ParameterGroupPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        ''' <summary>
        ''' Gives the sort key for child items of a parameter group. The key is the child
        ''' parameter's ParameterNode as a Decimal. For example, parameters whose nodes are 3, 1 and
        ''' 2 get keys 3, 1 and 2, so they can be put in node order.
        ''' </summary>
        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            ' The context here is a child parameter, not the group itself. CType throws an
            ' InvalidCastException if anything other than a ParameterFullDTO is passed in.
            Dim ch As ParameterFullDTO = CType(aContext, ParameterFullDTO)
            Return Convert.ToDecimal(ch.ParameterNode)
        End Function

        ''' <summary>
        ''' Fills the dictionary with a collection initializer, which calls Add for each pair. A key
        ''' given twice would throw an ArgumentException the first time the map is read, so each new
        ''' name must be unique.
        ''' </summary>
        Private Sub InitializeParameterGroupPropertyMap()
            Me._parameterGroupPropertyMap = New Dictionary(Of String, Func(Of ParameterGroupFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"Attributes", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   ' The template text and the context factory are used here,
                                   ' together with ObjectType.ParameterGroup, so the inherited
                                   ' attribute evaluation knows which kind of object owns the
                                   ' attributes. Only this entry uses the factory.
                                   Return EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.ParameterGroup)
                               End Function},
                {"Parameters", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   ' Uses the template text to choose an item from the group's
                                   ' Parameters collection, typed as ParameterFullDTO. This is the
                                   ' same type that OrderByChildList casts its context to. This
                                   ' entry and Attributes are the only ones that read the
                                   ' template.
                                   Return Me.EvaluateCollectionIndex(Of ParameterFullDTO)(t, x.Parameters)
                               End Function},
                 {"Sample", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                ' The template name "Sample" returns the SampleId member, so
                                ' callers get the identifier and not a sample object.
                                Return x.SampleId
                            End Function},
                 {"ParameterGroup", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                        Return x.ParameterGroup
                                    End Function},
                {"ParameterGroupNode", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                           Return x.ParameterGroupNode
                                       End Function},
                {"AssignedByUserName", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                           ' "AssignedByUserName" reads AssignedByUsername, which
                                           ' differs from the key in case. "AssignedBy" further
                                           ' down reads a separate member.
                                           Return x.AssignedByUsername
                                       End Function},
                {"Reanalysis", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   Return x.Reanalysis
                               End Function},
                {"Status", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                               Return x.Status
                           End Function},
                {"AccessRight", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.AccessRight
                                End Function},
                {"ShortDescription", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                         Return x.ShortDescription
                                     End Function},
                {"Description", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.Description
                                End Function},
                {"ValueF", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                               Return x.ValueF
                           End Function},
                {"ValueS", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                               Return x.ValueS
                           End Function},
                {"ExecutionStartDate", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                           Return x.ExecutionStartDate
                                       End Function},
                {"ExecutionEndDate", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                         Return x.ExecutionEndDate
                                     End Function},
                {"ManuallyEntered", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                        Return x.ManuallyEntered
                                    End Function},
                {"AssignDate", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   Return x.AssignDate
                               End Function},
                {"AssignedBy", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   ' Kept apart from "AssignedByUserName" above. Each key maps to
                                   ' its own DTO member, and the two keys are not resolved from
                                   ' each other.
                                   Return x.AssignedBy
                               End Function},
                {"ManuallyAdded", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                      Return x.ManuallyAdded
                                  End Function},
                {"Format", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                               Return x.Format
                           End Function},
                {"Unit", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                             Return x.Unit
                         End Function},
                {"ConfirmAssign", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                      Return x.ConfirmAssign
                                  End Function},
                {"LifeCycle", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                  Return x.LifeCycle
                              End Function},
                {"LifeCycleVersion", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                         Return x.LifeCycleVersion
                                     End Function},
                {"AllowModify", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.AllowModify
                                End Function},
                {"Context", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                Return x.Context
                            End Function},
                {"ContextKey1", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    ' The five context-key names map in order to CONTEXT_KEY1
                                    ' through CONTEXT_KEY5. Template names use mixed case with no
                                    ' underscore, while the DTO members use upper case with
                                    ' underscores.
                                    Return x.CONTEXT_KEY1
                                End Function},
                {"ContextKey2", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.CONTEXT_KEY2
                                End Function},
                {"ContextKey3", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.CONTEXT_KEY3
                                End Function},
                {"ContextKey4", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.CONTEXT_KEY4
                                End Function},
                {"ContextKey5", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.CONTEXT_KEY5
                                End Function},
                {"ExecutorUserName", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                         ' "ExecutorUserName" and "Executor" are separate keys,
                                         ' and each reads its own member. The same holds for
                                         ' "PlannedExecutorUserName" and "PlannedExecutor".
                                         Return x.ExecutorUsername
                                     End Function},
                {"PlannedExecutorUserName", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                                Return x.PlannedExecutorUsername
                                            End Function},
                {"ParameterProfileVersion", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                                Return x.ParameterProfileVersion
                                            End Function},
                {"Executor", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                 Return x.Executor
                             End Function},
                {"PlannedExecutor", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                        Return x.PlannedExecutor
                                    End Function},
                {"AllowAnyParameter", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                          Return x.AllowAnyParameter
                                      End Function},
                {"NeverCreateMethods", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                           Return x.NeverCreateMethods
                                       End Function},
                {"Delay", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                              Return x.Delay
                          End Function},
                {"DelayUnit", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                  ' The singular key "DelayUnit" reads the plural member
                                  ' DelayUnits. Templates must use the singular form.
                                  Return x.DelayUnits
                              End Function},
                {"LastComment", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                    Return x.LastComment
                                End Function},
                {"ParameterGroupClass", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                            Return x.ParameterGroupClass
                                        End Function},
                {"LogHistory", Function(x As ParameterGroupFullDTO, t As String, p As ISubstitutionContextFactory)
                                   ' This is the last entry. Any name not in this map, including
                                   ' one in different case, has no entry here.
                                   Return x.LogHistory
                               End Function}
             }
        End Sub

    End Class
End Namespace
