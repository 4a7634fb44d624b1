Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators.PropertyEvaluators

Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Resolves dotted property paths against the entities held in the evaluation context, then
    ''' walks each further segment through the property evaluator registered for the name of that
    ''' segment.
    ''' </summary>
    Public Class PropertySubstitutionEvaluator : Inherits EvaluatorBase

        ''' <summary>
        ''' Starts as Nothing and is filled on the first read of PropertyEvaluatorMap; after that
        ''' the same evaluator instances are reused for every expression.
        ''' </summary>
        Private mPropertyEvaluatorMap As Dictionary(Of String, BasePropertyEvaluator)
        Private ReadOnly mSubstitutionEvaluatorHelper As New SubstitutionEvaluatorHelper

        Public ReadOnly Property PropertyEvaluatorMap As Dictionary(Of String, BasePropertyEvaluator)
            Get
                If mPropertyEvaluatorMap Is Nothing Then
                    InitializePropertyEvaluatorMap()
                End If
                Return mPropertyEvaluatorMap
            End Get
        End Property

        Public Sub New()
            MyBase.New(SubstitutionType.Property)
        End Sub

        ''' <summary>
        ''' Property substitutions carry no type prefix, so this evaluator matches only the empty
        ''' expression string.
        ''' </summary>
        Public Overrides Function Match(ByVal aExpression As String) As Boolean
            Return aExpression = ""
        End Function

        ''' <summary>
        ''' Works recursively. The head of the parts list picks an evaluator, and that evaluator
        ''' receives the rest of the path. If the parts are Request, Samples and Name, the Request
        ''' evaluator gets "Samples.Name" and the request. Two parts remain, so the method calls
        ''' itself on "Samples.Name" with the returned object. There "Samples" resolves to the
        ''' Sample evaluator, which gets "Name". One part then remains, so that result is returned.
        ''' </summary>
        Protected Function EvaluateNavigationExpression(ByVal aTemplate As String,
                                                        ByVal aObject As Object,
                                                        ByVal aDatabaseContext As RnDConnection,
                                                        ByVal aSubsContextFactory As ISubstitutionContextFactory) As Object
            Dim lTemplateParts As List(Of String) = mSubstitutionEvaluatorHelper.GetSplittedPartsOfTemplate(aTemplate)

            Dim lObjectName As String = lTemplateParts.First()
            ' The split at "[" drops an index suffix, so "Samples[0]" is looked up as "Samples"
            ' and then mapped to "Sample".
            Dim lContextName As String = ResolveContextName(lObjectName.Split("["c).First())

            ' An unknown head name ends the whole navigation with Nothing instead of throwing.
            If Not PropertyEvaluatorMap.ContainsKey(lContextName) Then
                Return Nothing
            End If

            Dim lPropertyEvaluator As BasePropertyEvaluator = PropertyEvaluatorMap.Item(lContextName)

            ' Removing the head means the evaluator sees its own property name first. The
            ' shortened list also becomes the next template, so the property just read picks the
            ' evaluator for the next step.
            lTemplateParts.RemoveAt(0)
            aObject = lPropertyEvaluator.Evaluate(String.Join(".", lTemplateParts), aObject, aDatabaseContext, aSubsContextFactory)

            ' With a single part left, the value returned by the evaluator is already final. A
            ' Nothing result also stops the recursion.
            If lTemplateParts.Count > 1 AndAlso aObject IsNot Nothing Then
                ' A value whose type lives in System.Collections.Generic, such as a List(Of T),
                ' cannot be navigated by name, so the path yields Nothing.
                If aObject.GetType().Namespace = "System.Collections.Generic" Then
                    Return Nothing
                End If

                Dim lNewTemplate As String = String.Join(".", lTemplateParts)
                aObject = EvaluateNavigationExpression(lNewTemplate, aObject, aDatabaseContext, aSubsContextFactory)
            End If

            Return aObject
        End Function

        ''' <summary>
        ''' Picks the root object by the first part of the template and hands any remaining path to
        ''' EvaluateNavigationExpression.
        ''' </summary>
        Protected Overrides Function EvaluateCurrentExpression(aTemplate As String,
                                                               aContext As SubstitutionEvaluationContext,
                                                               aNestedValues As List(Of SubstitutionExpression)) As Object

            Dim lSplitedTemplateParts As List(Of String) = mSubstitutionEvaluatorHelper.GetSplittedPartsOfTemplate(aTemplate)
            Dim lEntityName As String = lSplitedTemplateParts.First()

            Dim lObject As Object = Nothing

            Dim lSubsContextFactory As ISubstitutionContextFactory = aContext.ContextProviderFactory
            ' Each check needs both a non-null context member and an exact, case-sensitive name.
            ' If nothing matches, lObject stays Nothing and is still passed on.
            If aContext.Request IsNot Nothing AndAlso lEntityName.Equals("Request") Then
                lObject = aContext.Request
            End If
            If aContext.Specification IsNot Nothing AndAlso lEntityName.Equals("Specification") Then
                lObject = aContext.Specification
            End If
            If aContext.SchedulerEvent IsNot Nothing AndAlso lEntityName.Equals("SchedulerEvent") Then
                lObject = aContext.SchedulerEvent
            End If
            If aContext.Sample IsNot Nothing AndAlso lEntityName.Equals("Sample") Then
                lObject = aContext.Sample
            End If
            If aContext.Plate IsNot Nothing AndAlso lEntityName.Equals("Plate") Then
                lObject = aContext.Plate
            End If
            If aContext.ParameterGroup IsNot Nothing AndAlso lEntityName.Equals("ParameterGroup") Then
                lObject = aContext.ParameterGroup
            End If
            If aContext.Parameter IsNot Nothing AndAlso lEntityName.Equals("Parameter") Then
                lObject = aContext.Parameter
            End If
            If aContext.Method IsNot Nothing AndAlso lEntityName.Equals("Method") Then
                lObject = aContext.Method
            End If
            If aContext.User IsNot Nothing AndAlso lEntityName.Equals("User") Then
                lObject = aContext.User
            End If
            ' The template name "Task" selects the context's TaskDefinition, and the map below
            ' also keys its evaluator as "Task".
            If aContext.TaskDefinition IsNot Nothing AndAlso lEntityName.Equals("Task") Then
                lObject = aContext.TaskDefinition
            End If
            If aContext.BomItem IsNot Nothing AndAlso lEntityName.Equals("BomItem") Then
                lObject = aContext.BomItem
            End If

            ' A bare entity name such as "Sample" returns the context object itself, with no
            ' evaluator involved.
            If lSplitedTemplateParts.Count = 1 Then
                Return lObject
            End If
            ' The full template is passed on, not the remainder, because
            ' EvaluateNavigationExpression reads the head again to choose the evaluator.
            Return EvaluateNavigationExpression(aTemplate, lObject, aContext.DatabaseContext, lSubsContextFactory)
        End Function

        ''' <summary>
        ''' Turns plural collection names used in paths into the singular keys of
        ''' PropertyEvaluatorMap. A name that is not listed, such as "InfoFields", is returned
        ''' unchanged and must then match a map key as it stands.
        ''' </summary>
        Private Function ResolveContextName(ByVal aObjectName As String) As String
            Dim lTemplateEntityMap = New Dictionary(Of String, String) From {
                {"Requests", "Request"},
                {"Samples", "Sample"},
                {"ParameterGroups", "ParameterGroup"},
                {"Parameters", "Parameter"},
                {"Methods", "Method"},
                {"Plate", "Plate"},
                {"Users", "User"}}

            If lTemplateEntityMap.ContainsKey(aObjectName) Then
                Return lTemplateEntityMap(aObjectName)
            End If
            Return aObjectName
        End Function

        ''' <summary>
        ''' Keys must equal the names ResolveContextName returns. That is why "UserProfiles",
        ''' "InfoFields" and "InfoCards" stay plural here.
        ''' </summary>
        Private Sub InitializePropertyEvaluatorMap()
            mPropertyEvaluatorMap = New Dictionary(Of String, BasePropertyEvaluator) From {
                {"Request", New RequestPropertyEvaluator},
                {"Sample", New SamplePropertyEvaluator},
                {"ParameterGroup", New ParameterGroupPropertyEvaluator},
                {"Parameter", New ParameterPropertyEvaluator},
                {"Method", New MethodPropertyEvaluator},
                {"User", New UserPropertyEvaluator},
                {"UserProfiles", New UserProfilePropertyEvaluator},
                {"InfoFields", New InfoFieldPropertyEvaluator},
                {"InfoCards", New InfoCardPropertyEvaluator},
                {"Specification", New SpecificationPropertyEvaluator},
                {"Plate", New PlatePropertyEvaluator},
                {"SchedulerEvent", New SchedulerEventPropertyEvaluator},
                {"Task", New TaskPropertyEvaluator},
                {"BomItem", New BomItemEvaluator()}
            }
        End Sub

    End Class
End Namespace
