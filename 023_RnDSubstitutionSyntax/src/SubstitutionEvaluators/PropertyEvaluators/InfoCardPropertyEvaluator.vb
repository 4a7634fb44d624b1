' Resolves named properties of an info card for the substitution engine, using the same lazily
' built table of property name to function as the other property evaluators. "InfoFields" copies
' the card's info fields into a list and hands them, with the template and context factory, to the
' inherited info-field evaluation. "Attributes" goes to the inherited attribute evaluation with
' the InfoCard object type. OrderByChildList gives a decimal sort key for the card's child info
' fields.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
Public Class InfoCardPropertyEvaluator : Inherits BasePropertyEvaluator

    Private mInfoCardsPropertyMap As Dictionary(Of String, Func(Of InfoCardFullDTO, String, ISubstitutionContextFactory, Object))

    Private ReadOnly Property InfoCardsPropertyMap As Dictionary(Of String, Func(Of InfoCardFullDTO, String, ISubstitutionContextFactory, Object))
        Get
            If mInfoCardsPropertyMap Is Nothing Then
                InitializeInfoCardsPropertyMap()
            End If
            Return mInfoCardsPropertyMap
        End Get
    End Property

    'Context is assumed to be InfoCard
    Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
        Return GetPropertyValue(Of InfoCardFullDTO)(aContext, aPropertyName, InfoCardsPropertyMap, aTemplate, aSubsContextFactory)
    End Function

    Public Overrides Function OrderByChildList(aContext As Object) As Decimal
        ' The context here is a child info field, not the card, so a non-InfoFieldFullDTO argument
        ' makes CType throw; for example, node number 3 becomes the sort key 3D.
        Return Convert.ToDecimal(CType(aContext, InfoFieldFullDTO).InfoFieldNodeNumber)
    End Function

    Private Sub InitializeInfoCardsPropertyMap()
        mInfoCardsPropertyMap = New Dictionary(Of String, Func(Of InfoCardFullDTO, String, ISubstitutionContextFactory, Object)) From {
         {"InfoFields", Function(x, t, p)
                            ' ToList hands the evaluator a new list of the card's fields, with the
                            ' template text still unresolved.
                            Return EvaluateCurrentExpressionAsInfoFields(t, x.InfoFields.ToList, p)
                        End Function},
         {"Attributes", Function(x, t, p)
                            Return EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.InfoCard)
                        End Function}
        }
    End Sub
End Class
End Namespace
