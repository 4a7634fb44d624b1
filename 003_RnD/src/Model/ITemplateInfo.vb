' Points to a template by an optional ID and version, both of which can be set.
Namespace Model
    Public Interface ITemplateInfo

        Property ID As Nullable(Of Decimal)
        Property Version As Nullable(Of Decimal)

    End Interface
End Namespace
