' Exposes a fixed set of user profile header properties to substitution expressions.
' EvaluateObject passes the context to the base GetPropertyValue together with a map from names to
' lambdas, which is built on first use and then reused.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class UserProfilePropertyEvaluator
        Inherits BasePropertyEvaluator

        Private mUserProfilePropertyMap As Dictionary(Of String, Func(Of UserProfileHeaderDTO, String, ISubstitutionContextFactory, Object))

        ''' <summary>
        ''' Builds the map on first read; later reads return the same instance.
        ''' </summary>
        Private ReadOnly Property UserProfilePropertyMap As Dictionary(Of String, Func(Of UserProfileHeaderDTO, String, ISubstitutionContextFactory, Object))
            Get
                If mUserProfilePropertyMap Is Nothing Then
                    InitializeUserProfilePropertyMap()
                End If
                Return mUserProfilePropertyMap
            End Get
        End Property

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            Return GetPropertyValue(Of UserProfileHeaderDTO)(aContext, aPropertyName, UserProfilePropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException()
        End Function

        ''' <summary>
        ''' Each lambda ignores the template and the factory and returns the DTO value unconverted.
        ''' The exposed name IsActive reads the Active property, while every other name matches its
        ''' property.
        ''' </summary>
        Private Sub InitializeUserProfilePropertyMap()
            mUserProfilePropertyMap = New Dictionary(Of String, Func(Of UserProfileHeaderDTO, String, ISubstitutionContextFactory, Object)) From {
                {"ID", Function(c, t, p) c.ID},
                {"Version", Function(c, t, p) c.Version},
                {"Description", Function(c, t, p) c.Description},
                {"EffectiveFrom", Function(c, t, p) c.EffectiveFrom},
                {"EffectiveTill", Function(c, t, p) c.EffectiveTill},
                {"IsActive", Function(c, t, p) c.Active}
                }
        End Sub
    End Class
End Namespace
