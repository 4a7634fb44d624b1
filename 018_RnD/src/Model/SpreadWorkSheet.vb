Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Utilities

Namespace Model
    ''' <summary>
    ''' Wrapper over one worksheet. Setters write straight to the DTO and raise no property change
    ''' notification.
    ''' </summary>
    Public Class SpreadWorkSheet
        Inherits CustomizationObject(Of WorkSheetDTO, EF.RndvSpreadSheetOp)
        Implements ISpreadWorkSheet

        ''' <summary>
        ''' Both arguments go directly to the base constructor. The row cache below is left empty
        ''' until Rows is first read.
        ''' </summary>
        Public Sub New(aSpreadSheetDTO As WorkSheetDTO, aApi As API.IAPI)
            MyBase.New(aSpreadSheetDTO, aApi)
        End Sub


        ''' <summary>
        ''' The body is empty, so committing a worksheet writes nothing by itself. Setter edits stay
        ''' only in the DTO.
        ''' </summary>
        Friend Overrides Sub CommitChanges()

        End Sub


        ''' <summary>
        ''' ActiveCell is held as free text, and nothing checks that it names a cell that exists in
        ''' Rows.
        ''' </summary>
        Public Property ActiveCell As String Implements ISpreadWorkSheet.ActiveCell
            Get
                Return InternalDTO.ActiveCell
            End Get
            Set(value As String)
                ' String.Compare lets Nothing be assigned. Nothing compares as different from any
                ' text, so it gets replaced.
                If String.Compare(value, ActiveCell) <> 0 Then
                    InternalDTO.ActiveCell = value
                End If
            End Set
        End Property
#Region " FrozenColumns"

        ''' <summary>
        ''' FrozenColumns is nullable, so it can be cleared to Nothing as well as set to a count.
        ''' </summary>
        Public Property FrozenColumns As Decimal? Implements ISpreadWorkSheet.FrozenColumns
            Get
                Return InternalDTO.FrozenColumns
            End Get
            Set(value As Decimal?)
                ' IsEqualTo decides here, and an equal value leaves the DTO untouched.
                If Not value.IsEqualTo(FrozenColumns) Then
                    InternalDTO.FrozenColumns = value
                End If
            End Set
        End Property
#End Region


#Region " FrozenRows"
        ''' <summary>
        ''' FrozenRows uses the same IsEqualTo rule as FrozenColumns.
        ''' </summary>
        Public Property FrozenRows As Decimal? Implements ISpreadWorkSheet.FrozenRows
            Get
                Return InternalDTO.FrozenRows
            End Get
            Set(value As Decimal?)
                If Not value.IsEqualTo(FrozenRows) Then
                    InternalDTO.FrozenRows = value
                End If
            End Set
        End Property

#End Region
#Region " ID"
        ''' <summary>
        ''' ID is read-only on a worksheet, unlike SheetCell.ID, so the key cannot be reassigned
        ''' through this wrapper.
        ''' </summary>
        Public ReadOnly Property ID As Decimal Implements ISpreadWorkSheet.ID
            Get
                Return InternalDTO.ID

            End Get
        End Property

#End Region

#Region " MergedCells"
        ''' <summary>
        ''' ReadOnly only stops callers from replacing the list reference. The list's contents
        ''' remain changeable.
        ''' </summary>
        Public ReadOnly Property MergedCells As List(Of String) Implements ISpreadWorkSheet.MergedCells
            Get
                ' This returns the DTO's own list, so edits to it change the worksheet data
                ' directly.
                Return InternalDTO.MergedCells

            End Get
        End Property

#End Region

#Region " Name"
        ''' <summary>
        ''' The name is stored as given, so a name differing only in case from the old one is still
        ''' written.
        ''' </summary>
        Public Property Name As String Implements ISpreadWorkSheet.Name
            Get
                Return InternalDTO.Name

            End Get
            Set(value As String)
                If String.Compare(value, Name) <> 0 Then
                    InternalDTO.Name = value
                End If
            End Set
        End Property

#End Region

#Region " Rows"

        ''' <summary>
        ''' This field stays Nothing until Rows is first read. Nothing in this class resets it, so
        ''' later changes to InternalDTO.Rows are not picked up once it has been filled.
        ''' </summary>
        Private _mSheetRows As List(Of ISheetRow)
        Public ReadOnly Property Rows As List(Of ISheetRow) Implements ISpreadWorkSheet.Rows
            Get
                ' Wrapped once and cached. The list is a copy, so adding or removing rows does not
                ' reach InternalDTO.Rows.
                If _mSheetRows Is Nothing Then
                    ' ToList builds the wrapper list once. GetSheetRows receives the API, so each
                    ' row wrapper is created with the same API as this sheet.
                    _mSheetRows = WrapperConverter.GetSheetRows(InternalDTO.Rows, API).ToList
                End If
                Return _mSheetRows

            End Get
        End Property

#End Region

#Region " Selection"

        ''' <summary>
        ''' The selection text is stored verbatim and is not matched against ActiveCell.
        ''' </summary>
        Public Property Selection As String Implements ISpreadWorkSheet.Selection
            Get
                Return InternalDTO.Selection

            End Get
            Set(value As String)
                If String.Compare(value, Selection) <> 0 Then
                    InternalDTO.Selection = value
                End If
            End Set
        End Property

#End Region


#Region " ShowGridLines"
        ''' <summary>
        ''' ShowGridLines is a nullable flag, compared through IsEqualTo like FrozenColumns and
        ''' FrozenRows.
        ''' </summary>
        Public Property ShowGridLines As Boolean? Implements ISpreadWorkSheet.ShowGridLines
            Get
                Return InternalDTO.ShowGridLines

            End Get
            Set(value As Boolean?)
                If Not value.IsEqualTo(ShowGridLines) Then
                    InternalDTO.ShowGridLines = value
                End If
            End Set
        End Property

#End Region


#Region " SpreadSheetID"
        ''' <summary>
        ''' SpreadSheetID is a read-only link to the owning spreadsheet. The worksheet cannot be
        ''' moved to another spreadsheet through this wrapper.
        ''' </summary>
        Public ReadOnly Property SpreadSheetID As Decimal Implements ISpreadWorkSheet.SpreadSheetID
            Get
                Return InternalDTO.SpreadSheetID
            End Get
        End Property

#End Region




    End Class

End Namespace
