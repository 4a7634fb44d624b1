' Holds nullable decimal keys that locate a method under a sample, parameter group and parameter,
' each level with a node value.
Namespace Model
    Public Class MethodKeys

        Public Property SampleId As Decimal?
        Public Property ParameterGroup As Decimal?
        Public Property ParameterGroupNode As Decimal?
        Public Property Parameter As Decimal?
        Public Property ParameterNode As Decimal?
        Public Property MethodId As Decimal?
        Public Property MethodNode As Decimal?

    End Class
End Namespace
