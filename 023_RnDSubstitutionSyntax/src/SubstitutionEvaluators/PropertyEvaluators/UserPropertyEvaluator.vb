' Resolves named properties of a user object for substitution templates by looking the name up in
' a dictionary of delegates and passing that map to the inherited GetPropertyValue. The map is
' built lazily on first access. The class also supplies the user's ID as the sort key for ordering
' child lists.
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class UserPropertyEvaluator
        Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Maps a property name to a delegate that takes the user, the template text and the
        ''' context factory.
        ''' </summary>
        Private mUserPropertyMap As Dictionary(Of String, Func(Of UserFullDTO, String, ISubstitutionContextFactory, Object))

        Private ReadOnly Property UserPropertyMap As Dictionary(Of String, Func(Of UserFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' Builds the map on first read, so each instance builds it at most once.
                If mUserPropertyMap Is Nothing Then InitializeUserPropertyMap()
                Return mUserPropertyMap
            End Get
        End Property

        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' Lookup and invocation are left to the base GetPropertyValue, with this class's map.
            Return GetPropertyValue(Of UserFullDTO)(aContext, aPropertyName, UserPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            ' Throws InvalidCastException when the context is not a UserHeaderDTO.
            Return CType(aContext, UserHeaderDTO).ID
        End Function

        Private Sub InitializeUserPropertyMap()
            ' Only Attributes and UserProfiles use the template text. The remaining entries return
            ' a field directly, and IsActive reads Active.
            mUserPropertyMap =
                New Dictionary(Of String, Func(Of UserFullDTO, String, ISubstitutionContextFactory, Object)) From {
                    {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.User)},
                    {"UserProfiles", Function(x, t, p) EvaluateCollectionIndex(Of UserProfileHeaderDTO)(t, x.UserProfiles)},
                    {"ID", Function(x, t, p) x.ID},
                    {"LogHistory", Function(x, t, p) x.LogHistory},
                    {"IsActive", Function(x, t, p) x.Active},
                    {"StatusDescription", Function(x, t, p) x.StatusDescription},
                    {"EffectiveTill", Function(x, t, p) x.EffectiveTill},
                    {"EffectiveFrom", Function(x, t, p) x.EffectiveFrom},
                    {"IsTemplate", Function(x, t, p) x.IsTemplate},
                    {"UserName", Function(x, t, p) x.UserName},
                    {"Contact", Function(x, t, p) x.Contact},
                    {"LanguageId", Function(x, t, p) x.LanguageId}
                }
        End Sub
    End Class
End Namespace
