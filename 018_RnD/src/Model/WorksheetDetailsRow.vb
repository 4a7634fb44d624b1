' Immutable row that links a worksheet ID, a sample ID and a row number, and can be created only
' from inside this assembly.
Imports RnD.Customizations.Interfaces
Namespace Model
Public Class WorksheetDetailsRow
    Implements IWorksheetDetailsRow

#Region "Properties"

    Public ReadOnly Property WorkSheetID As Decimal? Implements IWorksheetDetailsRow.WorkSheetID

    Public ReadOnly Property SampleID As Decimal? Implements IWorksheetDetailsRow.SampleID

    Public ReadOnly Property RowNumber As Decimal Implements IWorksheetDetailsRow.RowNumber

#End Region 'Properties

#Region "Constructors"

    Friend Sub New(aWorksheetID As Decimal?,
                   aSampleID As Decimal?,
                   aRowNumber As Decimal)

        ' Assigns the implicit backing fields of the read-only auto-properties. After
        ' construction, no code can change them.
        _WorkSheetID = aWorksheetID
        _SampleID = aSampleID
        _RowNumber = aRowNumber
    End Sub

#End Region 'Constructors

End Class

End Namespace
