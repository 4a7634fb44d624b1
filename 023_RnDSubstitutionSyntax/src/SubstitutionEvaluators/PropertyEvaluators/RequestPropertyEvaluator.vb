' Resolves named properties of a request object for the substitution syntax by looking each name
' up in a lazily built table of delegates. EvaluateObject hands the context, the property name,
' the template string and the context factory to the inherited GetPropertyValue together with that
' table. Most entries return a field of the request directly. The InfoCards, InfoFields,
' Attributes and Samples entries pass the string and the factory on to inherited helper
' evaluators.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class RequestPropertyEvaluator
        Inherits BasePropertyEvaluator


        ''' <summary>
        ''' Table built on first use; each delegate receives the request, a string and the context
        ''' factory, and returns the property's value.
        ''' </summary>
        Private mRequestPropertyMap As Dictionary(Of String, Func(Of RequestFullDTO, String, ISubstitutionContextFactory, Object))

        ''' <summary>
        ''' The table is built only the first time it is read, and the same instance is reused
        ''' afterwards.
        ''' </summary>
        Private ReadOnly Property RequestPropertyMap As Dictionary(Of String, Func(Of RequestFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                If mRequestPropertyMap Is Nothing Then
                    InitializeRequestPropertyMap()
                End If
                Return mRequestPropertyMap
            End Get
        End Property

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object

            ' The inherited GetPropertyValue gets the context, the name, the table, the template
            ' and the factory; the request type is supplied as the type argument.
            Return GetPropertyValue(Of RequestFullDTO)(aContext, aPropertyName, RequestPropertyMap, aTemplate, aSubsContextFactory)

        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            ' DirectCast takes the context as a sample object here, not a request, and throws
            ' InvalidCastException for any other type; the ID is returned as a Decimal sort key.
            Return Convert.ToDecimal(DirectCast(aContext, SampleFullDTO).ID)

        End Function

        Private Sub InitializeRequestPropertyMap()
            ' Keys use the default case-sensitive string comparer, and a duplicate key would make
            ' Add throw ArgumentException while the table is built. Several keys differ from the
            ' field they read: "CreatedById" reads CreatedBy, "IsActive" reads Active,
            ' "RequestTemplate" reads TemplateId and "RequestTemplateVersion" reads
            ' TemplateVersion. "InfoFields" first collects the fields from the request's
            ' InfoCards, and "Samples" indexes into the request's Samples collection using the
            ' string argument.
            mRequestPropertyMap = New Dictionary(Of String, Func(Of RequestFullDTO, String, ISubstitutionContextFactory, Object)) _
            From {{"InfoCards", Function(x, y, z) EvaluateCurrentExpressionAsInfoCards(Of RequestFullDTO)(y, x, z)},
                  {"InfoFields", Function(x, y, z) EvaluateCurrentExpressionAsInfoFields(y, GetInfoFields(x.InfoCards), z)},
                  {"Attributes", Function(x, y, z) EvaluateCurrentExpressionAsAttribute(y, x, z, ObjectType.RequestHeader)},
                  {"Samples", Function(x, y, z) EvaluateCollectionIndex(Of SampleFullDTO)(y, x.Samples)},
                  {"ID", Function(x, t, z) x.ID},
                  {"ShortDescription", Function(x, t, z) x.ShortDescription},
                  {"Description", Function(x, t, z) x.Description},
                  {"CreationDate", Function(x, t, z) x.CreationDate},
                  {"SamplingDate", Function(x, t, z) x.SamplingDate},
                  {"CreatedById", Function(x, t, z) x.CreatedBy},
                  {"CreatedByUsername", Function(x, t, z) x.CreatedByUsername},
                  {"Status", Function(x, t, z) x.Status},
                  {"StatusDescription", Function(x, t, z) x.StatusDescription},
                  {"AllowModify", Function(x, t, z) x.AllowModify},
                  {"IsActive", Function(x, t, z) x.Active},
                  {"LifeCycleDescription", Function(x, t, z) x.LifeCycleDescription},
                  {"AccessRight", Function(x, t, z) x.AccessRight},
                  {"ExecutionStartDate", Function(x, t, z) x.ExecutionStartDate},
                  {"ExecutionEndDate", Function(x, t, z) x.ExecutionEndDate},
                  {"Date1", Function(x, t, z) x.Date1},
                  {"Date2", Function(x, t, z) x.Date2},
                  {"Date3", Function(x, t, z) x.Date3},
                  {"Date4", Function(x, t, z) x.Date4},
                  {"Date5", Function(x, t, z) x.Date5},
                  {"LifeCycle", Function(x, t, z) x.LifeCycle},
                  {"LifeCycleVersion", Function(x, t, z) x.LifeCycleVersion},
                  {"Priority", Function(x, t, z) x.Priority},
                  {"LabelFormat", Function(x, t, z) x.LabelFormat},
                  {"ModifyReason", Function(x, t, z) x.ModifyReason},
                  {"RequestTemplate", Function(x, t, z) x.TemplateId},
                  {"RequestTemplateType", Function(x, t, z) x.RequestTemplateType},
                  {"RequestTemplateVersion", Function(x, t, z) x.TemplateVersion},
                  {"AllowAnySampleType", Function(x, t, z) x.AllowAnySampleType},
                  {"AllowNewSample", Function(x, t, z) x.AllowNewSample},
                  {"ResponsableForHandlingOfRequest", Function(x, t, z) x.ResponsibleForHandlingOfRequest},
                  {"ResponsableForHandlingOfRequestUserName", Function(x, t, z) x.ResponsibleForHandlingOfRequestUsername},
                  {"ObjectType", Function(x, t, z) x.ObjectType},
                  {"AssignableRequestTypes", Function(x, t, z) x.AssignableRequestTypes},
                  {"HasSample", Function(x, t, z) x.HasSample},
                  {"HasAssignableSample", Function(x, t, z) x.HasAssignableSample},
                  {"RequestClass", Function(x, t, z) x.RequestClass}
            }
        End Sub
    End Class
End Namespace
