' Holds the result of comparing two specification info fields: a difference flag, the keys of both
' fields and a list of Difference entries from the CompareNetObjects library.
' SpecificationInfoFieldKeys identifies a field by parent ID, info card node number, info field
' node number and display type, which its constructor sets from its four arguments.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.Common.Enums

Namespace Model

    Public Class SpecificationInfoFieldCompare

        Public Property Difference As Boolean
        Public Property OriginalInfoField As SpecificationInfoFieldKeys
        Public Property ComparedInfoField As SpecificationInfoFieldKeys

        Public Property Differences As List(Of Difference)
    End Class


    Public Class SpecificationInfoFieldKeys
        Public Sub New(aParentId As Decimal?, aInfoCardNodeNumber As Decimal?, aInfoFieldNodeNumber As Decimal?, aDisplayType As DisplayType)
            ParentId = aParentId
            InfoCardNodeNumber = aInfoCardNodeNumber
            InfoFieldNodeNumber = aInfoFieldNodeNumber
            DisplayType = aDisplayType
        End Sub

        Public Property ParentId As Decimal?
        Public Property InfoCardNodeNumber As Decimal?
        Public Property InfoFieldNodeNumber As Decimal?
        Public Property DisplayType As DisplayType


    End Class

End Namespace
