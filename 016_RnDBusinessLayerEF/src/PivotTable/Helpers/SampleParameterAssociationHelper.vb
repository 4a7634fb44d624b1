' Holds the decimal keys that link a request, parameter group, parameter and sample, together with
' the group and parameter node keys.
Namespace PivotTable.Helpers


    Public Class SampleParameterAssociationHelper
        ''' <summary>
        ''' Every argument must have a value, because reading Value on an empty Nullable throws
        ''' InvalidOperationException. The nullable inputs are unwrapped into non-nullable
        ''' properties.
        ''' </summary>
        Public Sub New(aRequestId As Nullable(Of Decimal), aParameterGroup As Nullable(Of Decimal), aParameter As Nullable(Of Decimal), aSample As Nullable(Of Decimal), aParameterGroupNode As Nullable(Of Decimal), aParameterNode As Nullable(Of Decimal))
            Me.RequestId = aRequestId.Value
            Me.ParameterGroup = aParameterGroup.Value
            Me.Parameter = aParameter.Value
            Me.Sample = aSample.Value
            Me.ParameterNode = aParameterNode.Value
            Me.ParameterGroupNode = aParameterGroupNode.Value
        End Sub

        Public Property RequestId As Decimal
        Public Property ParameterGroup As Decimal
        Public Property ParameterGroupNode As Decimal
        Public Property ParameterNode As Decimal
        Public Property Parameter As Decimal
        Public Property Sample As Decimal


    End Class
End Namespace
