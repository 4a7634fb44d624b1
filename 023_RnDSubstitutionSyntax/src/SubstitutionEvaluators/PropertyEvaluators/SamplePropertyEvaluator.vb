Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    ''' <summary>
    ''' Resolves sample placeholders by name, either to a field value or to a nested evaluation of
    ''' info cards, info fields, attributes or parameter groups.
    ''' </summary>
    Public Class SamplePropertyEvaluator
        Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Backing field for the map. It stays Nothing until SamplePropertyMap is first read. Each
        ''' entry takes the sample, the rest of the template and the context factory, and returns
        ''' the value for one placeholder name.
        ''' </summary>
        Private mSamplePropertyMap As Dictionary(Of String, Func(Of SampleFullDTO, String, ISubstitutionContextFactory, Object))

        ''' <summary>
        ''' The first read builds the map, and later reads on the same instance return that same
        ''' dictionary without rebuilding it.
        ''' </summary>
        Private ReadOnly Property SamplePropertyMap As Dictionary(Of String, Func(Of SampleFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                If mSamplePropertyMap Is Nothing Then
                    InitializeSamplePropertyMap()
                End If
                Return mSamplePropertyMap
            End Get
        End Property

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The incoming context is handled as a SampleFullDTO, and the property name is
            ' resolved against SamplePropertyMap. The template and the factory are passed on so
            ' that nested entries can keep evaluating the rest of the template.
            Return GetPropertyValue(Of SampleFullDTO)(aContext, aPropertyName, SamplePropertyMap, aTemplate, aSubsContextFactory)
        End Function

        ''' <summary>
        ''' Parameter groups reached by index are ordered by their node.
        ''' </summary>
        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            ' DirectCast throws InvalidCastException when the context is not a
            ' ParameterGroupFullDTO, so this ordering applies only to parameter group items.
            Return Convert.ToDecimal(DirectCast(aContext, ParameterGroupFullDTO).ParameterGroupNode)
        End Function

        ''' <summary>
        ''' Keys are the template names of Consts.ObjectProperties and Consts.SampleProperties; the
        ''' sample type is the sample's template.
        ''' </summary>
        Private Sub InitializeSamplePropertyMap()
            ' The map uses the default case-sensitive comparer, so a placeholder must match a
            ' key's case exactly. A duplicate key in this initializer throws ArgumentException the
            ' first time the map is built. Only InfoCards, InfoFields, Attributes and
            ' ParameterGroups use the template and the factory to evaluate further. InfoFields
            ' first collects the fields of the sample's info cards, and ParameterGroups selects an
            ' item by index. Every other entry ignores both and returns one field. Some keys
            ' differ from their properties: CreatedById reads CreatedBy, IsActive reads Active,
            ' and SampleType reads TemplateId.
            mSamplePropertyMap = New Dictionary(Of String, Func(Of SampleFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"InfoCards", Function(x, t, p) EvaluateCurrentExpressionAsInfoCards(Of SampleFullDTO)(t, x, p)},
                {"InfoFields", Function(x, t, p) EvaluateCurrentExpressionAsInfoFields(t, GetInfoFields(x.InfoCards), p)},
                {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.Sample)},
                {"ParameterGroups", Function(x, t, p) EvaluateCollectionIndex(Of ParameterGroupFullDTO)(t, x.ParameterGroups)},
                {"ID", Function(x, t, p) x.ID},
                {"CodeMask", Function(x, t, p) x.CodeMask},
                {"Description", Function(x, t, p) x.Description},
                {"CreationDate", Function(x, t, p) x.CreationDate},
                {"SamplingDate", Function(x, t, p) x.SamplingDate},
                {"CreatedById", Function(x, t, p) x.CreatedBy},
                {"CreatedByUsername", Function(x, t, p) x.CreatedByUsername},
                {"Status", Function(x, t, p) x.Status},
                {"StatusDescription", Function(x, t, p) x.StatusDescription},
                {"AllowModify", Function(x, t, p) x.AllowModify},
                {"IsActive", Function(x, t, p) x.Active},
                {"LifeCycle", Function(x, t, p) x.LifeCycle},
                {"LifeCycleVersion", Function(x, t, p) x.LifecycleVersion},
                {"LifeCycleDescription", Function(x, t, p) x.LifeCycleDescription},
                {"AccessRight", Function(x, t, p) x.AccessRight},
                {"ExecutionStartDate", Function(x, t, p) x.ExecutionStartDate},
                {"ExecutionEndDate", Function(x, t, p) x.ExecutionEndDate},
                {"Date1", Function(x, t, p) x.Date1},
                {"Date2", Function(x, t, p) x.Date2},
                {"Date3", Function(x, t, p) x.Date3},
                {"Date4", Function(x, t, p) x.Date4},
                {"Date5", Function(x, t, p) x.Date5},
                {"Priority", Function(x, t, p) x.Priority},
                {"LabelFormat", Function(x, t, p) x.LabelFormat},
                {"LogHistory", Function(x, t, p) x.LogHistory},
                {"ModifyReason", Function(x, t, p) x.ModifyReason},
                {"LastComment", Function(x, t, p) x.LastComment},
                {"ObjectType", Function(x, t, p) x.ObjectType},
                {"AllowAnyParameterProfile", Function(x, t, p) x.AllowAnyParameterProfile},
                {"HasAssignableSample", Function(x, t, p) x.HasAssignableSample},
                {"SampleClass", Function(x, t, p) x.SampleClass},
                {"SampleType", Function(x, t, p) x.TemplateId},
                {"SampleTypeShortDescription", Function(x, t, p) x.TemplateShortDescription},
                {"SampleTypeVersion", Function(x, t, p) x.TemplateVersion},
                {"ShelfLifeUnit", Function(x, t, p) x.ShelfLifeUnit},
                {"ShelfLifeValue", Function(x, t, p) x.ShelfLifeValue},
                {"Study", Function(x, t, p) x.Study}
            }
        End Sub
    End Class
End Namespace
