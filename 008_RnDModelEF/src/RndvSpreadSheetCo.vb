' Defines a spreadsheet entity that holds sheet-level settings (active sheet, size, component and
' dilution fields) and owns collections of RndvSpreadSheetCoWs, RndvSpreadSheetCoName and two
' other linked entity types. Most of its properties implement ISpreadSheetEntity closed over the
' Ws and Name types. Code written against that interface can therefore read and fill this class
' without knowing the concrete type. The two collections outside the interface can only be reached
' through the class itself.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces

Partial Public Class RndvSpreadSheetCo
    Inherits BaseEntity
    Implements Common.IEntity
    Implements IHasSequence
    Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName)
    ''' <summary>
    ''' Not nullable, so an unset ID reads as zero, while ROWS and COLUMNS can be Nothing.
    ''' </summary>
    Public Property ID As Decimal Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).ID
    Public Property ACTIVE_SHEET As String Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).ACTIVE_SHEET
    Public Property ROWS As Decimal? Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).ROWS
    Public Property COLUMNS As Decimal? Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).COLUMNS
    ''' <summary>
    ''' Nothing here means no component type is set, which is distinct from every enum member;
    ''' DILUTION_TP follows the same rule.
    ''' </summary>
    Public Property COMP_TP As SpreadSheetComponentType? Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).COMP_TP
    Public Property COMP_COL As String Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).COMP_COL
    Public Property COMP_ID As Decimal? Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).COMP_ID
    Public Property HEADER As String Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).HEADER
    Public Property TARGET_COL As String Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).TARGET_COL
    Public Property DILUTION As String Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).DILUTION
    Public Property DILUTION_TP As SpreadSheetDilutionType? Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).DILUTION_TP

    ''' <summary>
    ''' Each collection starts as an empty HashSet, so new instances accept items without a null
    ''' check. Overridable lets Entity Framework substitute lazy-loading proxies.
    ''' </summary>
    Public Overridable Property RndvIpIeSpreadSheet As ICollection(Of RndvIpIeSpreadSheet) = New HashSet(Of RndvIpIeSpreadSheet)
    Public Overridable Property RndvSpreadSheetWs As ICollection(Of RndvSpreadSheetCoWs) = New HashSet(Of RndvSpreadSheetCoWs) Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).RndvSpreadSheetWs
    Public Overridable Property RndvSpreadSheetName As ICollection(Of RndvSpreadSheetCoName) = New HashSet(Of RndvSpreadSheetCoName) Implements ISpreadSheetEntity(Of RndvSpreadSheetCoWs, RndvSpreadSheetCoName).RndvSpreadSheetName
    Public Overridable Property RndvMtCellSpreadSheet As ICollection(Of RndvMtCellSpreadSheet) = New HashSet(Of RndvMtCellSpreadSheet)

    ''' <summary>
    ''' Formatting is delegated to RnDConnection.GetStringFunction, which every entity here shares.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function

End Class
