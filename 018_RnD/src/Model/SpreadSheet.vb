' Wraps a stored spreadsheet for ISpreadSheet. ID and active sheet come straight from the DTO, and
' row and column counts from its Custom part. Worksheets become wrappers built once on first
' access.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.Utilities

Namespace Model
    Public Class SpreadSheet
        Inherits BaseCustomisationObject(Of SpreadSheetDTO)
        Implements ISpreadSheet

        Public Sub New(aSpreadSheetDTO As SpreadSheetDTO, aApi As API.IAPI)
            MyBase.New(aSpreadSheetDTO, aApi)
        End Sub

        Public ReadOnly Property ID As Decimal? Implements ISpreadSheet.ID
            Get
                Return InternalDTO.ID

            End Get
        End Property

#Region " ActiveSheet"
        Public ReadOnly Property ActiveSheet As String Implements ISpreadSheet.ActiveSheet
            Get
                Return InternalDTO.ActiveSheet
            End Get
        End Property
#End Region

#Region "Sheets"
        Private _mSheets As List(Of ISpreadWorkSheet)
        Public ReadOnly Property Sheets As List(Of ISpreadWorkSheet) Implements ISpreadSheet.Sheets
            Get
                ' Built once from InternalDTO.Sheets and cached, so every call returns the same
                ' list and later changes to the DTO's sheets are not picked up.
                If _mSheets Is Nothing Then
                    _mSheets = WrapperConverter.GetSheets(InternalDTO.Sheets, API).ToList
                End If
                Return _mSheets

            End Get
        End Property

#End Region

#Region "RowsCount"
        Public ReadOnly Property RowsCount As Decimal Implements ISpreadSheet.RowsCount
            Get
                ' Reads through InternalDTO.Custom, so the DTO must have Custom set before
                ' RowsCount or ColumnsCount is read.
                Return InternalDTO.Custom.Rows
            End Get
        End Property
#End Region

#Region "ColumnsCount"
        Public ReadOnly Property ColumnsCount As Decimal Implements ISpreadSheet.ColumnsCount
            Get
                Return InternalDTO.Custom.Columns
            End Get
        End Property

#End Region

        Friend Overrides Sub CommitChanges()

        End Sub

    End Class
End Namespace
