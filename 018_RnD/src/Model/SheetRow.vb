' Wraps a stored spreadsheet row for ISheetRow. Its identifiers and height come from the DTO, and
' its cells become wrappers built on first access.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model.SpreadSheet
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.Utilities

Namespace Model
    Public Class SheetRow
        Inherits BaseCustomisationObject(Of SheetRowDTO)
        Implements ISheetRow

        Public Sub New(aSheetRow As SheetRowDTO, aApi As API.IAPI)
            MyBase.New(aSheetRow, aApi)
        End Sub

        Friend Overrides Sub CommitChanges()

        End Sub


        ''' <summary>
        ''' Every call returns the same List instance. Adding or removing items changes only this
        ''' cached list, not InternalDTO.Cells, because ToList made a separate list.
        ''' </summary>
        Public ReadOnly Property Cells As List(Of ISheetCell) Implements ISheetRow.Cells
            Get
                If _mSheetCells Is Nothing Then
                    _mSheetCells = WrapperConverter.GetSheetCells(InternalDTO.Cells, API).ToList
                End If
                Return _mSheetCells
            End Get
        End Property
        Private _mSheetCells As List(Of ISheetCell)

#Region " Height"

        Public Property Height As Decimal? Implements ISheetRow.Height
            Get
                Return InternalDTO.Height
            End Get
            Set(value As Decimal?)
                ' Writes only when the IsEqualTo extension reports a difference, so assigning the
                ' current height leaves the DTO untouched.
                If Not value.IsEqualTo(Height) Then
                    InternalDTO.Height = value
                End If
            End Set
        End Property

#End Region

#Region " ID"
        Public ReadOnly Property ID As Decimal Implements ISheetRow.ID
            Get
                Return InternalDTO.ID

            End Get
        End Property

#End Region

#Region " SpreadSheetID"
        Public ReadOnly Property SpreadSheetID As Decimal Implements ISheetRow.SpreadSheetID
            Get
                Return InternalDTO.SpreadSheetID
            End Get
        End Property

#End Region

#Region " WorkSheetID"
        Public ReadOnly Property WorkSheetID As Decimal Implements ISheetRow.WorkSheetID
            Get
                Return InternalDTO.WorkSheetID
            End Get
        End Property

#End Region


    End Class
End Namespace
