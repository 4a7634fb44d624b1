' Exposes the ValueS text field of a parameter specification to the calculation evaluator as a
' variable. The property name fixed at construction picks the field. GetValue and the StringValue
' property both read it through GetStringValue, so a name other than ValueS fails only when a
' value is first requested, not when the object is built. Indexing and string-property lookups are
' always rejected with exceptions.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Calculation
    Public Class SpecBasicStringPropertyEvaluator
        Implements IVariableEvaluator
        Implements IHasFormat

        Private mPropertyName As String
        Private mParameterSpec As ParameterPPSGFullDTO

        Public Sub New(aPropertyName As String, aParameterSpec As ParameterPPSGFullDTO)
            Me.mPropertyName = aPropertyName
            Me.mParameterSpec = aParameterSpec
        End Sub

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        ''' <summary>
        ''' StringValue is the only accepted property. The PrimitiveCellEvaluator is built from the
        ''' value that GetStringValue returns at this call.
        ''' </summary>
        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Select Case aProperty
                Case "StringValue"
                    Return New PrimitiveCellEvaluator(GetStringValue)
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Return GetStringValue()
        End Function

        Private Function GetStringValue() As IValueType
            Dim lSpecValue As String

            ' ValueS is the only name mapped to a field. Any other name throws
            ' NoSpecificPropertyException here, with the constructor's name rather than the one
            ' the formula asked for.
            Select Case Me.mPropertyName
                Case "ValueS"
                    lSpecValue = mParameterSpec.ValueS
                Case Else
                    Throw New NoSpecificPropertyException(Me.mPropertyName)
            End Select

            ' Null and empty text both become EmptyValue.Instance, so a blank ValueS cannot be
            ' told apart from an unset one.
            If String.IsNullOrEmpty(lSpecValue) Then
                Return EmptyValue.Instance
            Else
                Return New StringValue(lSpecValue)
            End If
        End Function

        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.ParameterSpecCell
            End Get
        End Property

        ''' <summary>
        ''' The format is fixed at "C" rather than read from the spec, unlike SpecPropertyEvaluator,
        ''' which returns mParameterSpec.Format.
        ''' </summary>
        Public ReadOnly Property Format As String Implements IHasFormat.Format
            Get
                Return "C"
            End Get
        End Property
    End Class
End Namespace
