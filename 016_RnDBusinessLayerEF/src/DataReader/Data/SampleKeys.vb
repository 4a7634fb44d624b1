' Key containers for sample data: a sample ID, extended by a subclass that adds info card, node
' and field IDs.
Namespace DataReader.Data
    Public Class SampleKeys
        Public Property SampleId As Decimal
    End Class

End Namespace

Public Class SampleInfoFieldKeys
    Inherits DataReader.Data.SampleKeys
    Public Property InfoCardId As Decimal
    Public Property InfoCardNode As Decimal
    Public Property InfoFieldId As Decimal
End Class
