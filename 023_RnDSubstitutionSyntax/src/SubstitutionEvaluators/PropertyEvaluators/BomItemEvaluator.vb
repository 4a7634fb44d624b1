' Resolves a named property of a bill-of-material item for the substitution engine. EvaluateObject
' passes the item, property name and template to the inherited GetPropertyValue along with a table
' keyed by property name, where each entry is a function of the item, the template text and the
' context factory. The table is built on first access and then reused by this instance. Six
' entries read a field of the item directly, while "Attributes" hands off to the inherited
' attribute evaluation. OrderByChildList is not supported for BOM items.
Imports LorriVio.Logger
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class BomItemEvaluator : Inherits BasePropertyEvaluator

        Private mBomItemPropertyMap As Dictionary(Of String, Func(Of BillOfMaterialItemFullSubstitutionDTO, String, ISubstitutionContextFactory, Object))

        ''' <summary>
        ''' Reading the table through this property rather than the field guarantees it is built
        ''' before its first use.
        ''' </summary>
        Private ReadOnly Property BomItemPropertyMap As Dictionary(Of String, Func(Of BillOfMaterialItemFullSubstitutionDTO, String, ISubstitutionContextFactory, Object))
            Get
                If mBomItemPropertyMap Is Nothing Then
                    InitializeBomItemPropertyMap()
                End If
                Return mBomItemPropertyMap
            End Get
        End Property

        'Context is assumed to be BomItem
        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The property, not the raw field, is passed so that GetPropertyValue never sees an
            ' unbuilt table.
            Return GetPropertyValue(Of BillOfMaterialItemFullSubstitutionDTO)(aContext, aPropertyName, BomItemPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException()
        End Function

        Private Sub InitializeBomItemPropertyMap()
            mBomItemPropertyMap = New Dictionary(Of String, Func(Of BillOfMaterialItemFullSubstitutionDTO, String, ISubstitutionContextFactory, Object)) From {
                {"Attributes", Function(x, t, p)
                                   ' This is the only entry that uses the template t and factory
                                   ' p, handing both on with the BOM item property object type.
                                   Return EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.BomItemProperty)
                               End Function},
                {"ComponentSp", Function(x, t, p) x.ComponentSp},
                {"ComponentSpVersion", Function(x, t, p) x.ComponentSpVersion},
                {"ComponentLocation", Function(x, t, p) x.ComponentLocation},
                {"Alternative", Function(x, t, p) x.Alternative},
                {"BomUsage", Function(x, t, p) x.BomUsage},
                {"ItemNumber", Function(x, t, p) x.ItemNumber}
            }
        End Sub

    End Class

End Namespace
