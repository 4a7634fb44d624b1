' Components tied to an info field by nullable ID and version.
Imports RnD.Common

Namespace Model.Belmebex

  Public Interface IComponentList

    Property Components As List(Of Component)

    Property InfofieldId As Decimal?
    Property InfofieldVersion As Decimal?

  End Interface

End Namespace
