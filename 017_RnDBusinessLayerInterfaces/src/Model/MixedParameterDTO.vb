Imports RnD
Imports RnD.Common.Attributes

Namespace Model
    ''' <summary>
    ''' Carries one parameter row for a sample, with its group, parameter and definition keys held
    ''' as nullable decimals, display text, a position and its MixedMethodDTO children. IsDefinition
    ''' is worked out from which keys are filled, and the allow-modify state is inherited from
    ''' HasComputedAllowModify.
    ''' </summary>
    Public Class MixedParameterDTO
        Inherits HasComputedAllowModify

        <IgnoreCompareAttribute>
        Public Property Sample As Decimal?
        <IgnoreCompareAttribute>
        Public Property ParameterGroup As Decimal?
        Public Property ParameterGroupNode As Decimal?
        <IgnoreCompareAttribute>
        Public Property Parameter As Decimal?
        Public Property ParameterNode As Decimal?
        Public Property ParameterSequence As Decimal?
        Public Property Description As String
        Public Property ShortDescription As String
        <IgnoreCompareAttribute>
        Public Property ParameterDefinition As Decimal?
        Public Property ParameterDefinitionVersion As Decimal?
        Public Property ParameterDefinitionSequence As Decimal?
        Public Property StatusStyle1 As String
        ''' <summary>
        ''' Position is a plain Integer, so it reads 0 when never set, unlike the nullable keys.
        ''' </summary>
        Public Property Position As Integer
        Public Property ConfirmAssign As Global.RnD.Common.Enums.NullableBool

        ''' <summary>
        ''' No list is created here, so Methods stays Nothing until a caller assigns one.
        ''' </summary>
        Public Property Methods As List(Of MixedMethodDTO)
        ''' <summary>
        ''' Example: Parameter = 5 with ParameterNode = Nothing gives True, while Parameter = 5 with
        ''' ParameterNode = 7 gives False.
        ''' </summary>
        Public ReadOnly Property IsDefinition As Boolean
            Get
                ' False only when both Parameter and ParameterNode are set; a missing Parameter or
                ' a missing node both make this a definition.
                If Parameter IsNot Nothing Then Return (ParameterNode Is Nothing)
                Return True
            End Get
        End Property


    End Class

End Namespace
