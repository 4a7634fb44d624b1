' Identifies an info field for a task by lookup pointer, version, string ID, description and
' display type.
Imports RnD.Common.Enums

Namespace Model

    Public Class InfoFieldForTaskKeysDTO
        Public Property LookUpPtr As LookUpPtrIE
        Public Property Version As Decimal?
        Public Property ID As String
        Public Property ShortDescription As String
        Public Property DisplayType As DisplayType
    End Class

End Namespace
