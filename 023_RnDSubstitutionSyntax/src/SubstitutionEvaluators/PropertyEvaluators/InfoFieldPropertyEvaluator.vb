' Resolves named properties of a single info field for the substitution engine. Its lazily built
' table maps only "Attributes", which passes the template, field and context factory to the
' inherited attribute evaluation with the InfoField object type. EvaluateObject feeds that table
' to the inherited GetPropertyValue. OrderByChildList throws, so info fields cannot act as a
' parent whose children are sorted.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
Public Class InfoFieldPropertyEvaluator : Inherits BasePropertyEvaluator

    Private mInfoFieldsPropertyMap As Dictionary(Of String, Func(Of InfoFieldFullDTO, String, ISubstitutionContextFactory, Object))

    Private ReadOnly Property InfoFieldsPropertyMap As Dictionary(Of String, Func(Of InfoFieldFullDTO, String, ISubstitutionContextFactory, Object))
        Get
            ' The table is created only once, on the first read, and kept in the field after that.
            If mInfoFieldsPropertyMap Is Nothing Then
                InitializeInfoFieldsPropertyMap()
            End If
            Return mInfoFieldsPropertyMap
        End Get
    End Property

    'Context is assumed to be InfoField
    Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
        ' Going through the property ensures the single-entry table exists before the lookup by
        ' aPropertyName.
        Return GetPropertyValue(Of InfoFieldFullDTO)(aContext, aPropertyName, InfoFieldsPropertyMap, aTemplate, aSubsContextFactory)
    End Function

    Public Overrides Function OrderByChildList(aContext As Object) As Decimal
        Throw New NotImplementedException()
    End Function

    Private Sub InitializeInfoFieldsPropertyMap()
        mInfoFieldsPropertyMap = New Dictionary(Of String, Func(Of InfoFieldFullDTO, String, ISubstitutionContextFactory, Object)) From {
         {"Attributes", Function(x, t, p)
                            Return EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.InfoField)
                        End Function}
        }
    End Sub

End Class
End Namespace
