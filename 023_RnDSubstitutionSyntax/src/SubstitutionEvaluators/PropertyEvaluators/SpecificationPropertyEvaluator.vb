' Resolves named properties of a specification for the substitution syntax, returning either a
' plain field of a SpecificationFullDTO or the result of a nested evaluation. Property names are
' looked up in a dictionary of lambdas that is built lazily on first use and reused afterwards.
' EvaluateObject hands that dictionary, together with the template and context factory, to the
' inherited GetPropertyValue, which selects and runs the matching lambda.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.Common.Enums
Namespace SubstitutionEvaluators.PropertyEvaluators


    Public Class SpecificationPropertyEvaluator
        Inherits BasePropertyEvaluator

#Region " Private "
        ''' <summary>
        ''' Stays Nothing until SpecificationPropertyMap is first read. Each lambda receives the
        ''' DTO, the template text and the context factory.
        ''' </summary>
        Dim mSpecPropertyMap As Dictionary(Of String, Func(Of SpecificationFullDTO, String, ISubstitutionContextFactory, Object))
        Private ReadOnly Property SpecificationPropertyMap As Dictionary(Of String, Func(Of SpecificationFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' Builds the map once, so every later read returns the same dictionary instance.
                If (mSpecPropertyMap Is Nothing) Then
                    InitializeSpecificationPropertyMap()
                End If

                Return mSpecPropertyMap
            End Get
        End Property

        Private Sub InitializeSpecificationPropertyMap()
            ' Most entries ignore the template and factory and return a DTO member directly.
            ' InfoCards, InfoFields and Attributes instead pass the template on to inherited
            ' evaluators, and InfoFields first gathers fields from the DTO's InfoCards. The
            ' default comparer makes keys case-sensitive, and the key "SpType" reads SP_Type.
            mSpecPropertyMap = New Dictionary(Of String, Func(Of SpecificationFullDTO, String, ISubstitutionContextFactory, Object))() From {
                {"InfoCards", Function(x, t, p) EvaluateCurrentExpressionAsInfoCards(Of SpecificationFullDTO)(t, x, p)},
                {"InfoFields", Function(x, t, p) EvaluateCurrentExpressionAsInfoFields(t, GetInfoFields(x.InfoCards), p)},
                {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.Specification)},
                {"ID", Function(x, t, p) x.ID},
                {"Version", Function(x, t, p) x.Version},
                {"CreatedByUsername", Function(x, t, p) x.CreatedByUserName},
                {"Status", Function(x, t, p) x.Status},
                {"StatusDescription", Function(x, t, p) x.StatusDescription},
                {"LifeCycleDescription", Function(x, t, p) x.LifeCycleDescription},
                {"Description", Function(x, t, p) x.Description},
                {"LifeCycle", Function(x, t, p) x.LifeCycle},
                {"LifeCycleVersion", Function(x, t, p) x.LifeCycleVersion},
                {"ModifyReason", Function(x, t, p) x.ModifyReason},
                {"CreatedOn", Function(x, t, p) x.CreatedOn},
                {"CreatedBy", Function(x, t, p) x.CreatedBy},
                {"SpecificationValue", Function(x, t, p) x.SpecificationValue},
                {"SpType", Function(x, t, p) x.SP_Type},
                {"MaterialId", Function(x, t, p) x.MaterialId},
                {"FrameId", Function(x, t, p) x.FrameId},
                {"FrameShortDescription", Function(x, t, p) x.FrameShortDescription},
                {"FrameVersion", Function(x, t, p) x.FrameVersion}
            }
        End Sub

#End Region

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The map is passed by reference, so lookup and invocation happen in the base class.
            Return Me.GetPropertyValue(Of SpecificationFullDTO)(aContext, aPropertyName, SpecificationPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException()
        End Function


    End Class

End Namespace
