' Groups the decimal ids and node values of a sample, parameter group, parameter and method; each
' value is zero until set.
Namespace Model
Public Class MethodKeys

#Region "Properties"
    Public Property SampleId As Decimal
    Public Property ParameterGroupId As Decimal
    Public Property ParameterGroupNode As Decimal
    Public Property ParameterId As Decimal
    Public Property ParameterNode As Decimal
    Public Property MethodId As Decimal
    Public Property MethodNode As Decimal
#End Region

End Class
End Namespace
