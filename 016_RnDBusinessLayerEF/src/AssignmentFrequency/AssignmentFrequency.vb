' Decides whether an entity with an assignment frequency should be assigned for a given reference
' date. GetAssignmentResult picks the outcome from the frequency type. Custom types run a custom
' function resolved by name. Time- and count-based types go to a lazily created Frequency
' evaluator, keyed by the entity's numeric key property. When that evaluator gives a positive
' result with new last-scheduled or last-value data, the entity is updated and marked Modified in
' the session context, so the next save persists it.
Imports Microsoft.VisualBasic
Imports RnD.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model
Imports RnD.Model.EF
Imports RnD.Model.EF.Attributes
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Utilities
Imports LorriVio.Logger
Imports System.Reflection
Imports System.Data.Entity
Imports RnD.Common.AssignmentFrequency
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Exceptions
Imports RnD.Customizations
Imports RnD.Customizations.Interfaces
Imports RnD.CustomFunctionTypes

Namespace AssignmentFrequency

    Public Class AssignmentFrequency
        Inherits BusinessObject


#Region "Declarations"

        ''' <summary>
        ''' This class object logger
        ''' </summary>
        Private Shared Log As ILog = LogManager.GetLogger(GetType(AssignmentFrequency))
        ''' <summary>
        ''' A resolver that supplies no customization context, for callers that have none to pass.
        ''' </summary>
        Friend Shared EmptyContext As Func(Of IStandardCustomizationObject) = Function() Nothing

#End Region

#Region "Constructors"

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region "Methods"
        ''' <summary>
        ''' The Undefined check runs before the filter flag is read, so an unset type throws even
        ''' when filtering is off. With filtering on, ALWAYS gives True, while Once, Manual and any
        ''' unlisted type give False.
        ''' </summary>
        Friend Function GetAssignmentResult(ByVal aEntity As IHasAssignmentFrequency, ByVal aParentObjectType As ObjectType, ByVal aReferenceDate As DateTimeOffset?, ByVal aContextResolver As Func(Of IStandardCustomizationObject), ByVal aFilterFrequency As Boolean) As Boolean
            If aEntity.FREQ_TP = FrequencyType.Undefined Then
                Throw New BusinessException(String.Format(GetTranslatedException("FrequencyTypeNotSet"), aEntity.ToString()))
            End If
            'If the process does not require to resolve frequency filter we generally return true to avoid any filtering
            If aFilterFrequency = False Then
                Return True
            Else
                If aEntity.FREQ_TP = FrequencyType.ALWAYS Then
                    Return True
                ElseIf aEntity.FREQ_TP = FrequencyType.Once Then
                    Return False
                ElseIf aEntity.FREQ_TP = FrequencyType.Manual Then
                    Return False
                ElseIf aEntity.FREQ_TP = FrequencyType.Custom Then
                    Return GetCustomAssignmentFrequencyResult(aEntity, aContextResolver)
                ElseIf aEntity.FREQ_TP = FrequencyType.TimeBased OrElse aEntity.FREQ_TP = FrequencyType.CountBased Then
                    Return EvaluateAssignmentFrequencyInternal(aEntity, aParentObjectType, aReferenceDate)
                Else
                    Return False
                End If
            End If
        End Function

        Private Function EvaluateAssignmentFrequencyInternal(ByVal aEntity As IHasAssignmentFrequency, ByVal aParentObjectType As ObjectType, ByVal aReferenceDate As DateTimeOffset?) As Boolean
            ' The OrderBy inside the predicate does not change which property is chosen. The first
            ' property in reflection order that carries an EntityKeyAttribute is used, and First
            ' throws if there is none.
            Dim lProp = aEntity.GetType().GetProperties().Where(Function(aX) aX.GetCustomAttributes(True).OfType(Of EntityKeyAttribute)().OrderBy(Function(x) x.Sequence).Any()).First
            Dim lId As Decimal
            ' The key is converted with ToString and then parsed. For example, a key of 42 parses
            ' to 42D, while a non-numeric key raises IdTypeNotDecimal.
            If Decimal.TryParse(lProp.GetValue(aEntity, Nothing).ToString(), lId) Then
                Dim lResults = Me.Frequency.EvaluateAssignmentFrequency(aParentObjectType, lId, aEntity, aReferenceDate)
                If lResults IsNot Nothing AndAlso lResults.EvaluationResult Then
                    ' GetValueOrDefault makes a null date equal to the default date, so only real
                    ' changes mark the entity as modified.
                    If aEntity.LAST_SCHED.GetValueOrDefault <> lResults.LastScheduled.GetValueOrDefault OrElse String.Compare(aEntity.LAST_VAL, lResults.LastValue) <> 0 Then
                        aEntity.LAST_SCHED = lResults.LastScheduled
                        aEntity.LAST_VAL = lResults.LastValue
                        'mark the property changed
                        Me.Session.Context.Entry(aEntity).State = EntityState.Modified
                    End If
                    Return lResults.EvaluationResult
                End If
                ' A null result or a negative evaluation returns False and leaves the entity
                ' untouched.
                Return False
            Else
                Throw New BusinessException(GetTranslatedException("IdTypeNotDecimal"))
            End If
        End Function

        Private Function GetCustomAssignmentFrequencyResult(ByVal aEntity As IHasAssignmentFrequency, ByVal aContextResolver As Func(Of IStandardCustomizationObject)) As Boolean
            ' For Custom frequencies, FREQ_UNIT holds the name used to look up the function.
            Dim lFunct = CustomFunctionResolver.GetCustomFunction(Of ICustomAssignmentFrequencyWithContext)(aEntity.FREQ_UNIT)
            Dim lFlag As Boolean = False
            If lFunct IsNot Nothing Then
                ' Errors from the context resolver or from the function are only logged, so lFlag
                ' stays False and the entity is not assigned. A missing function throws instead.
                Try
                    'Execute the custom function with context
                    Dim lContext = aContextResolver.Invoke()
                    ' The scope wraps only the custom call, so the timing it records covers the
                    ' custom code alone.
                    Using New CustomCodeStopwatchScope(Me.Session, lFunct)
                        lFlag = lFunct.GetCustomAssignmentResult(aEntity, lContext)
                    End Using
                Catch ex As Exception
                    Log.Error("Error executing custom assignment frequency function with context for entity: " & aEntity.ToString(), ex)
                End Try
                Return lFlag
            Else
                Throw New BusinessException("Custom assignment frequency function was not found for entity: " & aEntity.ToString())
            End If
        End Function
#End Region

#Region "Properties"
        Dim mFrequency As Frequency = Nothing
        ''' <summary>
        ''' The evaluator is created on first use and reused for this instance's session.
        ''' </summary>
        Private ReadOnly Property Frequency() As Frequency
            Get
                If mFrequency Is Nothing Then
                    mFrequency = New Frequency(Me.Session)
                End If
                Return mFrequency
            End Get
        End Property
#End Region

    End Class

End Namespace
