' Suite grid cell states; NotAvailable, value zero, is the enum default.
Namespace Model.RnDSuiteGrid
    Public Enum RnDSuiteGridCellStatus
        NotAvailable
        [ReadOnly]
        Editable
        [Protected]
        Hidden
        HiddenCell
    End Enum
End Namespace
