' Carries one input/output identifier: an optional sample, input and output types, a source and a
' save id, plus parameter group, parameter and method keys, each paired with a short description
' and a node. Description is computed from the two types rather than stored.
Imports System.ComponentModel.DataAnnotations
Imports RnD.BusinessLayer.Interfaces.Validation.Attributes
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Attributes
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Namespace Model
    Public Class InputOutputIdentifierDTO
        Inherits BaseDTO

        Public Property Sample As Decimal?

        Public Property InputType As InputType?
        Public Property OutputType As SaveType?
        Public Property InputSource As String
        Public Property SaveId As String

        Public Property Description As String
            Get
                ' Appends the names of whichever types are set, input first, with no separator;
                ' with neither set it returns an empty string, and the empty setter discards any
                ' assigned value.
                Dim val As String = String.Empty
                If Me.InputType.HasValue Then val = val & Me.InputType.ToString
                If Me.OutputType.HasValue Then val = val & Me.OutputType.ToString
                Return val
            End Get
            Set(value As String)
            End Set
        End Property
        ''' <summary>
        ''' Only the three key properties carry IgnoreCompareAttribute; their short descriptions and
        ''' nodes do not.
        ''' </summary>
        <IgnoreCompareAttribute>
        Public Property ParameterGroup As Decimal?
        Public Property ParameterGroupShortDescription As String
        Public Property ParameterGroupNode As Decimal?
        <IgnoreCompareAttribute>
        Public Property Parameter As Decimal?
        Public Property ParameterShortDescription As String
        Public Property ParameterNode As Decimal?

        <IgnoreCompareAttribute>
        Public Property Method As Decimal?
        Public Property MethodShortDescription As String
        Public Property MethodNode As Decimal?

    End Class
End Namespace
