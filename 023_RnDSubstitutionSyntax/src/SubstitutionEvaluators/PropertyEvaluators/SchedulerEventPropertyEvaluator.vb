Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    ''' <summary>
    ''' Resolves scheduler event placeholders by name, either to a field value or to a nested
    ''' evaluation of info cards, info fields or attributes.
    ''' </summary>
    Public Class SchedulerEventPropertyEvaluator
        Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Backing field for the name-to-getter map, Nothing until the property below first builds
        ''' it. Each getter takes the event, the template text still to evaluate and the context
        ''' factory, and returns the placeholder's value.
        ''' </summary>
        Private mSchedulerEventPropertyMap As Dictionary(Of String, Func(Of SchedulerEventFullDTO, String, ISubstitutionContextFactory, Object))

        Private ReadOnly Property SchedulerEventPropertyMap As Dictionary(Of String, Func(Of SchedulerEventFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' The map is built on first access. Later evaluations on the same evaluator reuse
                ' that one dictionary.
                If mSchedulerEventPropertyMap Is Nothing Then
                    InitializeSchedulerEventPropertyMap()
                End If
                Return mSchedulerEventPropertyMap
            End Get
        End Property

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The base class's GetPropertyValue receives the map typed for SchedulerEventFullDTO,
            ' so the names this evaluator offers are the keys of that map.
            Return GetPropertyValue(Of SchedulerEventFullDTO)(aContext, aPropertyName, SchedulerEventPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        ''' <summary>
        ''' An event has no child list reached by index.
        ''' </summary>
        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            ' Every call throws, so a template must not order a scheduler event by a child list.
            Throw New NotImplementedException()
        End Function

        Private Sub InitializeSchedulerEventPropertyMap()
            ' Only the first three entries use the template text t and the factory p, for nested
            ' evaluation. InfoFields first collects the fields of the event's InfoCards with
            ' GetInfoFields. The other entries return a DTO member directly. Some keys differ from
            ' their members: CreatedById reads CreatedBy, IsActive reads Active, and
            ' LifeCycleVersion reads LifecycleVersion. Renaming a key therefore changes the
            ' placeholder templates must write. A repeated key makes the initializer throw
            ' ArgumentException when the map is first built.
            mSchedulerEventPropertyMap = New Dictionary(Of String, Func(Of SchedulerEventFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"InfoCards", Function(x, t, p) EvaluateCurrentExpressionAsInfoCards(Of SchedulerEventFullDTO)(t, x, p)},
                {"InfoFields", Function(x, t, p) EvaluateCurrentExpressionAsInfoFields(t, GetInfoFields(x.InfoCards), p)},
                {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.SchedulerEvent)},
                {"ID", Function(x, t, p) x.ID},
                {"Title", Function(x, t, p) x.Title},
                {"StartDate", Function(x, t, p) x.StartDate},
                {"EndDate", Function(x, t, p) x.EndDate},
                {"ScheduleID", Function(x, t, p) x.ScheduleID},
                {"CreatedById", Function(x, t, p) x.CreatedBy},
                {"Status", Function(x, t, p) x.Status},
                {"StatusDescription", Function(x, t, p) x.StatusDescription},
                {"AllowModify", Function(x, t, p) x.AllowModify},
                {"IsActive", Function(x, t, p) x.Active},
                {"LifeCycle", Function(x, t, p) x.LifeCycle},
                {"LifeCycleVersion", Function(x, t, p) x.LifecycleVersion},
                {"AccessRight", Function(x, t, p) x.AccessRight},
                {"LogHistory", Function(x, t, p) x.LogHistory},
                {"ObjectType", Function(x, t, p) x.ObjectType}
            }
        End Sub
    End Class
End Namespace
