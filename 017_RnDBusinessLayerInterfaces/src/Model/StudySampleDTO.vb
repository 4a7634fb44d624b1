' Links one sample to a study through nullable decimal references, adding the sample's short
' description, a sequence value, an assign date and an AssignedBy reference to what BaseDTO
' provides.
Namespace Model
    Public Class StudySampleDTO : Inherits Global.RnD.Common.Interfaces.BaseDTO
        Public Property Study As System.Nullable(Of Global.System.Decimal)

        Public Property Sample As System.Nullable(Of Global.System.Decimal)

        Public Property SampleShortDescription As System.String

        Public Property Sequence As System.Nullable(Of Global.System.Decimal)

        Public Property AssignDate As System.Nullable(Of Global.System.DateTime)

        Public Property AssignedBy As System.Nullable(Of Global.System.Decimal)
    End Class
End Namespace
