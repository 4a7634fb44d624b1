' Holds one method entry tied to a sample, parameter group and parameter, with node ids, display
' texts, sequence and position. IsDefinition decides from Method and MethodNode whether the entry
' is treated as a definition.
Imports RnD.Common
Imports RnD.Common.Attributes

Namespace Model
Public Class MixedMethodDTO
    Inherits HasComputedAllowModify
    <IgnoreCompareAttribute>
    Public Property Sample As Decimal?
    <IgnoreCompareAttribute>
    Public Property ParameterGroup As Decimal?
    Public Property ParameterGroupNode As Decimal?
    <IgnoreCompareAttribute>
    Public Property Parameter As Decimal?
    Public Property ParameterNode As Decimal?
    <IgnoreCompareAttribute>
    Public Property Method As Decimal?
    Public Property MethodNode As Decimal?
    Public Property Sequence As Decimal
    Public Property ShortDescription As String
    Public Property MethodDefinition As Decimal?
    Public Property MethodDefinitionVersion As Decimal?
    Public Property Description As String
    Public Property StatusStyle1 As String
    Public Property Position As Integer

    ''' <summary>
    ''' A definition unless Method has a value and MethodNode also has one. Example: Method 5 with
    ''' no MethodNode gives True, Method 5 with MethodNode 7 gives False, and no Method gives True
    ''' whatever MethodNode holds.
    ''' </summary>
    Public ReadOnly Property IsDefinition() As Boolean
        Get
            If Me.Method.HasValue = True Then
                Return Me.MethodNode.HasValue = False
            Else
                Return True
            End If
        End Get
    End Property
End Class
End Namespace
