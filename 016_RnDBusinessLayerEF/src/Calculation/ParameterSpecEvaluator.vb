' Exposes the fields of one parameter spec to formulas as named properties. On the first request
' for a name it creates one evaluator and caches it, so repeated lookups return the same object.
' Names in mStringProperties get a string evaluator; all other names get a spec property evaluator
' that is given the cell value type getter. AddCalculatedProperty must run before the first
' GetProperty for a name: it caches a calculated cell that wraps the plain evaluator, and
' GetProperty returns that cell from then on. The spec object itself has no value, no index and no
' string properties.
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports PostSharp.Patterns.Diagnostics

Namespace Calculation
Public Class ParameterSpecEvaluator
    Implements IVariableEvaluator

    ''' <summary>
    ''' Matched by exact, case-sensitive comparison, so only "ValueS" takes the string path.
    ''' </summary>
    Private mStringProperties As String() = {"ValueS"}

    Private mValueFormatter As IValueFormatter
    Private mCellValueTypeGetter As ICellValueTypeGetter
    Private mParameterSpec As ParameterPPSGFullDTO
    ''' <summary>
    ''' Cache shared by GetProperty and AddCalculatedProperty. Whichever of them handles a name
    ''' first decides the evaluator that is used for it.
    ''' </summary>
    Private mProperties As Dictionary(Of String, IVariableEvaluator) = New Dictionary(Of String, IVariableEvaluator)

    Public Sub New(lParameterSpec As ParameterPPSGFullDTO, aValueFormater As IValueFormatter, aCellValueTypeGetter As ICellValueTypeGetter)
        mParameterSpec = lParameterSpec
        mValueFormatter = aValueFormater
        mCellValueTypeGetter = aCellValueTypeGetter
    End Sub

    Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        Throw New NoIndexOperatorException()
    End Function

    <Log>
    Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        If mProperties.ContainsKey(aProperty) Then
            Return mProperties(aProperty)
        End If

        Dim lResult As IVariableEvaluator = GetPropertyObject(aProperty)
        ' The key was just found absent, so Add cannot hit a duplicate here.
        mProperties.Add(aProperty, lResult)
        Return lResult
    End Function

    <Log>
    Public Function GetPropertyObject(aProperty As String) As IVariableEvaluator
        If mStringProperties.Contains(aProperty) Then
            Return New SpecBasicStringPropertyEvaluator(aProperty, mParameterSpec)
        End If

        Return New SpecPropertyEvaluator(aProperty, mParameterSpec, mCellValueTypeGetter)
    End Function

    <Log>
    Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        Throw New NoTerminalValueException
    End Function


    <Log>
    Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoPropertyOperatorException
    End Function

    <Log>
    Friend Function AddCalculatedProperty(aProperty As String, lCalc As CalculationFormulaDTO, aInfoField As InfoFieldFullDTO) As ICalculatedCell
        Dim lResult As CalculatedParameterSpecCellEvaluator = Nothing
        ' If the name is already cached, by an earlier lookup or an earlier registration, nothing
        ' is added and Nothing is returned. The existing evaluator stays in place.
        If Not mProperties.ContainsKey(aProperty) Then
            Dim lEvaluator = GetPropertyObject(aProperty)
            ' The cell wraps the plain evaluator for the same name over the same spec object, so
            ' its writes and its resolved reads refer to one field.
            lResult = New CalculatedParameterSpecCellEvaluator(aProperty, lCalc, mParameterSpec, mValueFormatter, lEvaluator, aInfoField, mCellValueTypeGetter)
            mProperties.Add(aProperty, lResult)
        End If

        Return lResult
    End Function

    Public ReadOnly Property ObjectType As CalculationObject
        Get
            Return CalculationObject.ParameterSpecCell
        End Get
    End Property
End Class
End Namespace
