' Declares info field comparison: a detailed pair comparison that returns CompareNetObjects
' differences and accumulates into a by-reference result, plus a lazy Boolean check.
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Common
    Public Interface IComparable
        Function CompareInfoFieldPair(ByRef aInfoFieldsCompareResult As SpecificationInfoFieldCompare, aMatchingInfoFieldPair As KeyValuePair(Of InfoFieldFullDTO, InfoFieldFullDTO)) As List(Of Difference)
        Function CompareInfoFieldsLazy(aOriginalInfoField As InfoFieldDTO, aComparedInfoField As InfoFieldDTO) As Boolean
    End Interface
End Namespace
