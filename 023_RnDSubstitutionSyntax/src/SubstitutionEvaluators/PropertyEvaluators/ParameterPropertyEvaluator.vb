' Resolves named properties of a parameter record (ParameterFullDTO) for the substitution engine.
' EvaluateObject passes the context, property name and template to the inherited GetPropertyValue,
' together with a table that maps property names to functions. Each function receives the
' parameter, the template and the context factory, and returns the value. The table is built on
' first read through ParameterPropertyMap and then reused by later calls on the same instance.
' Most entries return a field directly, while "Attributes" and "Methods" hand the template to
' inherited helpers for further evaluation.
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UnitOfWork
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.Substitution.SubstitutionEvaluators
Imports RnD.Model.EF
Imports RnD.Model.Model
Imports RnD.Model.Model2.Analytical
Imports RnD.Model.Model2.Dashboard
Imports RnD.Repositories.Helpers
Imports RnD.ServiceLayer.Interfaces.Helpers
Imports RnD.Substitution.SubstitutionEvaluators.PropertyEvaluators
Imports RnD.Common.Enums
Imports System.Linq
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators.PositionEvaluators
Imports RnD.Common
Imports LorriVio.Logger
Imports RnD.BaseLayer

Namespace SubstitutionEvaluators.PropertyEvaluators

    Public Class ParameterPropertyEvaluator
        Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Backing field for the name-to-function table; it stays Nothing until
        ''' ParameterPropertyMap is first read.
        ''' </summary>
        Private mParameterPropertyMap As Dictionary(Of String, Func(Of ParameterFullDTO, String, ISubstitutionContextFactory, Object))

        Private ReadOnly Property ParameterPropertyMap As Dictionary(Of String, Func(Of ParameterFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' The table is built once per evaluator instance, on first use, so instances that
                ' are never asked for a property never allocate it.
                If mParameterPropertyMap Is Nothing Then
                    InitializeParameterPropertyMap()
                End If

                Return mParameterPropertyMap
            End Get
        End Property

        ''' <summary>
        ''' The generic argument tells the inherited lookup to treat the context as a
        ''' ParameterFullDTO before it invokes the function that matches aPropertyName.
        ''' </summary>
        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            Return GetPropertyValue(Of ParameterFullDTO)(aContext, aPropertyName, ParameterPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        ''' <summary>
        ''' Sort key for child lists: the context is cast to MethodFullDTO, not ParameterFullDTO,
        ''' and its MethodNode is converted to Decimal; a context of any other type makes CType
        ''' throw InvalidCastException.
        ''' </summary>
        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Return Convert.ToDecimal(CType(aContext, MethodFullDTO).MethodNode)
        End Function

        ''' <summary>
        ''' Keys use the dictionary's default ordinal, case-sensitive comparer, so template names
        ''' must match exactly; several keys differ from the field they read, e.g. "Sample" returns
        ''' SampleId, "IsActive" returns Active and "AssignedByUserName" returns AssignedByUsername.
        ''' </summary>
        Private Sub InitializeParameterPropertyMap()
            ' In each lambda x is the parameter, t the template and p the context factory;
            ' "Attributes" evaluates t as an attribute expression scoped to ObjectType.Parameter,
            ' and "Methods" uses t to index into x.Methods, while the rest ignore t and p. A
            ' duplicate key in this initializer would make Add throw ArgumentException on first
            ' access.
            mParameterPropertyMap = New Dictionary(Of String, Func(Of ParameterFullDTO, String, ISubstitutionContextFactory, Object)) From {
            {
                "Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.Parameter)
            },
            {
                "Methods", Function(x, t, p) EvaluateCollectionIndex(Of MethodFullDTO)(t, x.Methods)
            },
            {
                "Sample", Function(x, t, p) x.SampleId
            },
            {
                "ParameterGroup", Function(x, t, p) x.ParameterGroup
            },
            {
                "ParameterGroupNode", Function(x, t, p) x.ParameterGroupNode
            },
            {
                "Parameter", Function(x, t, p) x.Parameter
            },
            {
                "ParameterNode", Function(x, t, p) x.ParameterNode
            },
            {
                "AllowModify", Function(x, t, p) x.AllowModify
            },
            {
                "IsActive", Function(x, t, p) x.Active
            },
            {
                "Status", Function(x, t, p) x.Status
            },
            {
                "StatusDescription", Function(x, t, p) x.StatusDescription
            },
            {
                "AssignedByUserName", Function(x, t, p) x.AssignedByUsername
            },
            {
                "Reanalysis", Function(x, t, p) x.Reanalysis
            },
            {
                "ShortDescription", Function(x, t, p) x.ShortDescription
            },
            {
                "Description", Function(x, t, p) x.Description
            },
            {
                "ValueF", Function(x, t, p) x.ValueF
            },
            {
                "ValueS", Function(x, t, p) x.ValueS
            },
            {
                "Unit", Function(x, t, p) x.Unit
            },
            {
                "ExecutionStartDate", Function(x, t, p) x.ExecutionStartDate
            },
            {
                "ExecutionEndDate", Function(x, t, p) x.ExecutionEndDate
            },
            {
                "ManuallyEntered", Function(x, t, p) x.ManuallyEntered
            },
            {
                "ManuallyAdded", Function(x, t, p) x.ManuallyAdded
            },
            {
                "AssignDate", Function(x, t, p) x.AssignDate
            },
            {
                "AssignedBy", Function(x, t, p) x.AssignedBy
            },
            {
                "Format", Function(x, t, p) x.Format
            },
            {
                "LifeCycle", Function(x, t, p) x.LifeCycle
            },
            {
                "LifeCycleVersion", Function(x, t, p) x.LifeCycleVersion
            },
            {
                "Version", Function(x, t, p) x.Version
            },
            {
                "ParameterGroupShortDescription", Function(x, t, p) x.ParameterGroupShortDescription
            },
            {
                "ValidSpecsA", Function(x, t, p) x.ValidSpecsA
            },
            {
                "ValidSpecsB", Function(x, t, p) x.ValidSpecsB
            },
            {
                "ValidSpecsC", Function(x, t, p) x.ValidSpecsC
            },
            {
                "ValidLimitsA", Function(x, t, p) x.ValidLimitsA
            },
            {
                "ValidLimitsB", Function(x, t, p) x.ValidLimitsB
            },
            {
                "ValidLimitsC", Function(x, t, p) x.ValidLimitsC
            },
            {
                "ConfirmUid", Function(x, t, p) x.ConfirmUid
            },
            {
                "AllowAnyMethod", Function(x, t, p) x.AllowAnyMethod
            },
            {
                "CalculationMethod", Function(x, t, p) x.CalculationMethod
            }
        }
        End Sub
    End Class

End Namespace
