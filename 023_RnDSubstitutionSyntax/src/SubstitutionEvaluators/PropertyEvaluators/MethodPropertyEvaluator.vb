' Resolves named properties of a method record for the substitution syntax by mapping each
' property name to a function that reads a value from a MethodFullDTO. EvaluateObject passes the
' context, requested name, template and context factory to the inherited GetPropertyValue,
' together with a lookup table that is built on first use and then kept for the instance. Most
' entries return a DTO member directly, while the attribute entry hands off to the shared
' attribute evaluation.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.DTOs.Base
Imports RnD.Common.Enums
Imports RnD.SubstitutionSyntax.SubstitutionModels

Namespace SubstitutionEvaluators.PropertyEvaluators
    Public Class MethodPropertyEvaluator
        Inherits BasePropertyEvaluator

        ''' <summary>
        ''' Holds Nothing until MethodPropertyMap is first read; the property then fills it, so
        ''' nothing else should assign it.
        ''' </summary>
        Private mMethodPropertyMap As Dictionary(Of String, Func(Of MethodFullDTO, String, ISubstitutionContextFactory, Object))

        Private ReadOnly Property MethodPropertyMap As Dictionary(Of String, Func(Of MethodFullDTO, String, ISubstitutionContextFactory, Object))
            Get
                ' Builds the table on the first read only, so later evaluations on the same
                ' instance reuse one dictionary.
                If mMethodPropertyMap Is Nothing Then
                    InitializeMethodPropertyMap()
                End If

                Return mMethodPropertyMap
            End Get
        End Property


        Public Overrides Function EvaluateObject(aContext As Object, aPropertyName As String, aTemplate As String, aSubsContextFactory As ISubstitutionContextFactory) As Object
            ' The type argument MethodFullDTO fixes the type that every function in the map
            ' receives as its first argument.
            Return GetPropertyValue(Of MethodFullDTO)(aContext, aPropertyName, MethodPropertyMap, aTemplate, aSubsContextFactory)
        End Function

        Public Overrides Function OrderByChildList(aContext As Object) As Decimal
            Throw New NotImplementedException
        End Function

        Private Sub InitializeMethodPropertyMap()
            ' In each function, x is the method DTO, t the template and p the context factory.
            ' Only the Attributes entry uses t and p, passing them with ObjectType.Method. Most
            ' keys come from MethodHeaderDTO member names, but a few public names differ from the
            ' member read: IsActive reads Active, Method reads ID, and MethodDefinitionVersion
            ' reads Version. AllowModify casts the DTO to HasComputedAllowModify, and DirectCast
            ' throws InvalidCastException for an object that is not of that type.
            mMethodPropertyMap = New Dictionary(Of String, Func(Of MethodFullDTO, String, ISubstitutionContextFactory, Object)) From {
                {"Attributes", Function(x, t, p) EvaluateCurrentExpressionAsAttribute(t, x, p, ObjectType.Method)},
                {NameOf(MethodHeaderDTO.ParameterGroup), Function(x, t, p) x.ParameterGroup},
                {NameOf(MethodHeaderDTO.ParameterGroupNode), Function(x, t, p) x.ParameterGroupNode},
                {NameOf(MethodHeaderDTO.Parameter), Function(x, t, p) x.Parameter},
                {NameOf(MethodHeaderDTO.ParameterNode), Function(x, t, p) x.ParameterNode},
                {NameOf(MethodHeaderDTO.Reanalysis), Function(x, t, p) x.Reanalysis},
                {"IsActive", Function(x, t, p) x.Active},
                {NameOf(MethodHeaderDTO.Status), Function(x, t, p) x.Status},
                {NameOf(MethodHeaderDTO.StatusDescription), Function(x, t, p) x.StatusDescription},
                {NameOf(MethodHeaderDTO.ManuallyEntered), Function(x, t, p) x.ManuallyEntered},
                {NameOf(MethodHeaderDTO.ManuallyAdded), Function(x, t, p) x.ManuallyAdded},
                {NameOf(MethodHeaderDTO.ShortDescription), Function(x, t, p) x.ShortDescription},
                {NameOf(MethodHeaderDTO.Description), Function(x, t, p) x.Description},
                {NameOf(MethodHeaderDTO.Unit), Function(x, t, p) x.Unit},
                {NameOf(MethodHeaderDTO.Format), Function(x, t, p) x.Format},
                {NameOf(MethodHeaderDTO.ValueS), Function(x, t, p) x.ValueS},
                {NameOf(MethodHeaderDTO.ValueF), Function(x, t, p) x.ValueF},
                {NameOf(HasComputedAllowModify.AllowModify), Function(x, t, p) DirectCast(x, HasComputedAllowModify).AllowModify},
                {NameOf(MethodHeaderDTO.LifeCycle), Function(x, t, p) x.LifeCycle},
                {NameOf(MethodHeaderDTO.LifeCycleVersion), Function(x, t, p) x.LifeCycleVersion},
                {NameOf(MethodHeaderDTO.ExecutionStartDate), Function(x, t, p) x.ExecutionStartDate},
                {NameOf(MethodHeaderDTO.ExecutionEndDate), Function(x, t, p) x.ExecutionEndDate},
                {"Method", Function(x, t, p) x.ID},
                {NameOf(MethodHeaderDTO.MethodNode), Function(x, t, p) x.MethodNode},
                {"MethodDefinitionVersion", Function(x, t, p) x.Version},
                {NameOf(MethodHeaderDTO.SampleShortDescription), Function(x, t, p) x.SampleShortDescription},
                {NameOf(MethodHeaderDTO.Completed), Function(x, t, p) x.Completed},
                {NameOf(MethodHeaderDTO.ConfirmComplete), Function(x, t, p) x.ConfirmComplete},
                {NameOf(MethodHeaderDTO.Calibration), Function(x, t, p) x.Calibration}
            }
        End Sub

    End Class

End Namespace
