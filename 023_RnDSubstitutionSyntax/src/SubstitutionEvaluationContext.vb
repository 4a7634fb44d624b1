' Holds the objects a substitution expression can refer to, together with a table of callable
' functions gathered from registered objects. The DTO properties, the database connection and the
' context factory are plain settable slots that the caller fills; nothing here checks whether any
' of them is set. Add uses reflection to walk an object's public methods and wraps each one in a
' VbFunction bound to that object and to the factory given at construction. Each wrapper is stored
' under a key of the form TypeName.MethodName. Functions returns the same dictionary that Add
' fills, so later registrations are visible through it.
Imports System.Reflection
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.SubstitutionSyntax
Imports RnD.Model.EF
Public Class SubstitutionEvaluationContext
  Implements ISubstitutionEvaluationContext

  Private ReadOnly mObjectFactory As ICustomizationObjectFactory
  ''' <summary>
  ''' Created once in the constructor and never replaced, so every registration lands in this one
  ''' table.
  ''' </summary>
  Private ReadOnly mFunctions As Dictionary(Of String, IVbFunction)

  Public Sub New(aObjectFactory As ICustomizationObjectFactory)
    Me.mObjectFactory = aObjectFactory
    mFunctions = New Dictionary(Of String, IVbFunction)
  End Sub

  Public Property Request As RequestFullDTO Implements ISubstitutionEvaluationContext.Request

  Public Property Specification As SpecificationFullDTO Implements ISubstitutionEvaluationContext.Specification

  Public Property SchedulerEvent As SchedulerEventFullDTO Implements ISubstitutionEvaluationContext.SchedulerEvent

  Public Property Sample As SampleFullDTO Implements ISubstitutionEvaluationContext.Sample

  Public Property ParameterGroup As ParameterGroupFullDTO Implements ISubstitutionEvaluationContext.ParameterGroup

  Public Property Parameter As ParameterFullDTO Implements ISubstitutionEvaluationContext.Parameter

  Public Property Method As MethodFullDTO Implements ISubstitutionEvaluationContext.Method

  Public Property Plate As PlateFullDTO Implements ISubstitutionEvaluationContext.Plate

  Public Property User As UserFullDTO Implements ISubstitutionEvaluationContext.User

  Public Property TaskDefinition As TaskDefinitionFullDTO Implements ISubstitutionEvaluationContext.TaskDefinition

  Public Property BomItem As BillOfMaterialItemFullSubstitutionDTO Implements ISubstitutionEvaluationContext.BomItem

  Public Property DatabaseContext As RnDConnection Implements ISubstitutionEvaluationContext.DatabaseContext

  ''' <summary>
  ''' Returns the live dictionary, not a copy. A caller that adds an entry directly with
  ''' Dictionary.Add gets an exception on a repeated key, rather than the silent skip that Add
  ''' applies.
  ''' </summary>
  Public ReadOnly Property Functions As Dictionary(Of String, IVbFunction) Implements ISubstitutionEvaluationContext.Functions
    Get
      Return mFunctions
    End Get
  End Property

  Public Property ContextProviderFactory As ISubstitutionContextFactory Implements ISubstitutionEvaluationContext.ContextProviderFactory

  Public Sub Add(aObject As Common.SubstitutionSyntax.ISubstitutable) Implements ISubstitutionEvaluationContext.Add
    ' Find all Functions and add them
    For Each lMethodInfo In aObject.GetType().GetMethods()
      ' GetMethods with no arguments also returns inherited public methods, such as ToString from
      ' Object, so those are registered as well.
      If lMethodInfo.IsPublic Then
        ' Uses the short type name: a method Format on a type named Helpers gives
        ' "Helpers.Format". Because the namespace is dropped, same-named types from different
        ' namespaces produce the same keys.
        Dim lFuncKey As String = String.Format("{0}.{1}", aObject.GetType().Name, lMethodInfo.Name)
        Dim lFunc As IVbFunction = New SubstitutionEvaluators.VbFunction(aObject, lMethodInfo, mObjectFactory)
        ' A key can already exist with overloads, with two types sharing a name, or with the same
        ' object added twice. The entry already in the table is kept and this method is skipped.
        If Not mFunctions.ContainsKey(lFuncKey) Then
          mFunctions.Add(lFuncKey, lFunc)
        End If
      End If
    Next
  End Sub
End Class
